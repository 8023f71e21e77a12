Imports SELVEVEL

''' <summary>
''' The forms' resources: building the tree constructs every form of a mandate, the ones that
''' load their images from their resources included.
''' </summary>
Public Class ResourceTests

    ''' <summary>
    ''' This walks the tree depth-first and collects each node's form. Every node's Tag must be a
    ''' NodeTagInfo, or CType or Info.Form fails.
    ''' </summary>
    Private Shared Sub CollectForms(Nodes As TreeNodeCollection, Forms As List(Of Form))
        For Each Node As TreeNode In Nodes
            Dim Info As clsMainTreeview.NodeTagInfo = CType(Node.Tag, clsMainTreeview.NodeTagInfo)
            If Info.Form IsNot Nothing Then Forms.Add(Info.Form)
            CollectForms(Node.Nodes, Forms)
        Next
    End Sub

    <Fact>
    Public Sub BuildConstructsEveryTreeFormForDatevAndAddison()
        Using env As New TestEnvironment(), Converter As clsSELVEVELBase = env.NewConverter(), Tree As New clsMainTreeview()
            Assert.True(Converter.CreateMandate(4711, "Muster GmbH"))
            With Converter.Session.MandateSettings.MandateSettingsRow
                .UseDebtorExport = True
                .SELVEVELFactoringTypeID = 1
            End With
            Dim FormTypes As New HashSet(Of String)
            ' The tree is built once for each bookkeeping system. Form type names go into a set,
            ' so forms built by both runs count once.
            For Each BookkeepingSystemID As Integer In {0, 1}
                Converter.Session.MandateSettings.MandateSettingsRow.BookkeepingSystemID = BookkeepingSystemID
                Tree.Build(Converter.Session)
                Dim Forms As New List(Of Form)
                CollectForms(Tree.Nodes, Forms)
                For Each TreeForm As Form In Forms
                    FormTypes.Add(TreeForm.GetType.Name)
                Next
                ' Unloading between builds means the second build starts from an empty tree.
                Tree.Unload()
            Next
            ' 22 is the number of distinct form types across both builds.
            Assert.Equal(22, FormTypes.Count)
        End Using
    End Sub

End Class
