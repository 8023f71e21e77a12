' Replacement for the Messenger of the maker's shared library dekodiUniversal: user messages by
' number, read from a message catalogue (a text file, see SELVEVEL's Messages.txt).
Imports System.IO
Imports System.Text.RegularExpressions

Namespace dekodiUniversal

    ''' <summary>
    ''' Gives the program's user messages by number. The catalogue has one message a line:
    ''' Number TAB Buttons TAB Icon TAB Text. Buttons is a MsgBoxStyle name (OkOnly, OkCancel,
    ''' YesNo, YesNoCancel), Icon one of Information, Exclamation, Critical, Question. The text
    ''' holds the placeholders {0}, {1} … and \n for a line break. Lines starting with # are
    ''' comments.
    ''' </summary>
    Public Class Messenger

        Private ReadOnly _Messages As New Dictionary(Of Integer, MessengerMessage)

        ''' <summary>
        ''' For tests only: 0 shows every message box as normal; any other value is returned by
        ''' Show instead of showing a box.
        ''' </summary>
        Public Shared Property AutoAnswer As MsgBoxResult

        ''' <summary>
        ''' Number of the message last shown or answered through Show.
        ''' </summary>
        Public Shared Property LastMessageID As Integer

        ''' <summary>
        ''' Reads the whole catalogue. A line without four tab-separated parts, a number or known
        ''' button and icon names throws a FormatException naming the line.
        ''' </summary>
        Public Sub New(Catalogue As TextReader)
            Dim Line As String = Catalogue.ReadLine()
            Dim LineNo As Integer = 0
            Do While Line IsNot Nothing
                LineNo += 1
                If Line.Trim.Length > 0 AndAlso Not Line.StartsWith("#") Then
                    Dim Parts() As String = Line.Split(New Char() {ControlChars.Tab}, 4)
                    Dim ID As Integer
                    Dim Buttons As MsgBoxStyle
                    Dim Icon As MsgBoxStyle
                    If Parts.Length <> 4 OrElse Not Integer.TryParse(Parts(0).Trim, ID) OrElse
                        Not [Enum].TryParse(Parts(1).Trim, True, Buttons) OrElse
                        Not [Enum].TryParse(Parts(2).Trim, True, Icon) Then
                        Throw New FormatException("Meldungskatalog, Zeile " & LineNo.ToString & ": " & Line)
                    End If
                    _Messages(ID) = New MessengerMessage(ID, Buttons, Icon, Parts(3).Replace("\n", vbCrLf))
                End If
                Line = Catalogue.ReadLine()
            Loop
        End Sub

        ''' <summary>
        ''' The message with this number. An unknown number gives a message saying that the
        ''' number is missing from the catalogue.
        ''' </summary>
        Default Public ReadOnly Property Message(ID As Integer) As MessengerMessage
            Get
                Dim Found As MessengerMessage = Nothing
                If _Messages.TryGetValue(ID, Found) Then Return Found
                Return New MessengerMessage(ID, MsgBoxStyle.OkOnly, MsgBoxStyle.Critical, "Die Meldung Nr. " & ID.ToString & " fehlt im Meldungskatalog.")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One message of the catalogue: its text with placeholders, buttons and icon.
    ''' </summary>
    Public Class MessengerMessage

        Private Shared ReadOnly _Placeholder As New Regex("\{(\d+)\}")

        Private ReadOnly _ID As Integer
        Private ReadOnly _Buttons As MsgBoxStyle
        Private ReadOnly _Icon As MsgBoxStyle
        Private ReadOnly _Template As String

        Friend Sub New(ID As Integer, Buttons As MsgBoxStyle, Icon As MsgBoxStyle, Template As String)
            _ID = ID
            _Buttons = Buttons
            _Icon = Icon
            _Template = Template
        End Sub

        ''' <summary>
        ''' The text with {n} replaced by the n-th parameter. A missing or Nothing parameter, and
        ''' a Nothing array, leave the placeholder empty.
        ''' </summary>
        Public Function Text(ParamArray Params() As String) As String
            Return _Placeholder.Replace(_Template,
                Function(m As Match) As String
                    Dim Index As Integer = Integer.Parse(m.Groups(1).Value)
                    If Params Is Nothing OrElse Index >= Params.Length OrElse Params(Index) Is Nothing Then Return ""
                    Return Params(Index)
                End Function)
        End Function

        ''' <summary>
        ''' Shows the text in a modal message box titled "SELVEVEL" with the catalogue's buttons
        ''' and icon and returns the button pressed. While Messenger.AutoAnswer is set, no box is
        ''' shown and AutoAnswer is returned.
        ''' </summary>
        Public Function Show(ParamArray Params() As String) As MsgBoxResult
            Messenger.LastMessageID = _ID
            If Messenger.AutoAnswer <> 0 Then Return Messenger.AutoAnswer
            Return MsgBox(Text(Params), _Buttons Or _Icon, "SELVEVEL")
        End Function

    End Class

End Namespace
