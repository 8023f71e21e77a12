<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A temporary data folder for one test (the program's data-folder setting points at it) and
''' message boxes answered without being shown, and the German culture on the test's thread: the
''' program reads German dates and amounts. The licence is never validated here: tests begin
''' behind the start's licence check.
''' </summary>
Friend NotInheritable Class TestEnvironment
    Implements IDisposable

    Friend ReadOnly DataPath As String

    Private ReadOnly _OldCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Friend Sub New(Optional Answer As MsgBoxResult = MsgBoxResult.Yes)
        DataPath = Path.Combine(Path.GetTempPath(), "SELVEVEL.Tests." & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(DataPath)
        Environment.SetEnvironmentVariable("SELVEVEL_DATAPATH", DataPath)
        dekodiUniversal.Messenger.AutoAnswer = Answer
        dekodiUniversal.Messenger.LastMessageID = 0
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    End Sub

    ''' <summary>The program's central class on the temporary data folder.</summary>
    Friend Function NewConverter() As SELVEVEL.clsSELVEVELBase
        Return New SELVEVEL.clsSELVEVELBase()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = _OldCulture
        Environment.SetEnvironmentVariable("SELVEVEL_DATAPATH", Nothing)
        Try
            Directory.Delete(DataPath, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
