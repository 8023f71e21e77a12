' Stand-in for DATEV's export program krexport.exe. It does the program's part for clsDatevReader:
' from the command line the reader builds it takes one Berater's and Mandant's DATEV data from its
' data folder and writes the export file (open items or debtors) in the layout the reader expects.
'
' Data folder: the -Datenpfad argument, else the folder DATEV beside this program. In it:
'   <Berater>\<Mandant>\OP.csv          open items ("-Format:Offene Posten"), 90 fields a record
'   <Berater>\<Mandant>\Debitoren.csv   debtors ("-Format:Debitoren/Kreditoren"), 254 fields a record
' Both files: code page 1252, ';' separated, no header line, one record a line, in the export's
' column order, text fields in double quotes as DATEV writes them (an empty text field is "");
' trailing fields left off are written as empty text fields. Only records whose account (first field)
' lies from -KontoVon to -KontoBis are exported. The target file -Zieldatenpfad\-Zieldatei gets one
' header line and the records. An unknown Berater or Mandant writes nothing and ends with exit code 1.

''' <summary>
''' Console stand-in for DATEV's krexport.exe (see the comment at the top of this file).
''' </summary>
Module modKrexport

    Private ReadOnly _Encoding1252 As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

    Function Main(Args As String()) As Integer
        ' Arguments have the form -Name:Value; names are compared without case, unknown ones ignored.
        Dim Params As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each Arg As String In Args
            Dim Pos As Integer = Arg.IndexOf(":")
            If Arg.StartsWith("-") AndAlso Pos > 1 Then
                Params(Arg.Substring(1, Pos - 1)) = Arg.Substring(Pos + 1)
            End If
        Next

        For Each Name As String In New String() {"Berater", "Mandant", "Format", "KontoVon", "KontoBis", "Zieldatenpfad", "Zieldatei"}
            If Not Params.ContainsKey(Name) Then
                Console.Error.WriteLine("krexport: Parameter -" & Name & " fehlt.")
                Return 2
            End If
        Next

        Dim DataFile As String
        Dim FieldCount As Integer
        Select Case Params("Format")
            Case "Offene Posten"
                DataFile = "OP.csv"
                FieldCount = 90
            Case "Debitoren/Kreditoren"
                DataFile = "Debitoren.csv"
                FieldCount = 254
            Case Else
                Console.Error.WriteLine("krexport: Unbekanntes Format " & Params("Format") & ".")
                Return 2
        End Select

        ' GetFullPath turns the "\" of the reader's program path into the platform's separator.
        Dim DataPath As String = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(System.Reflection.Assembly.GetEntryAssembly.Location)), "DATEV")
        If Params.ContainsKey("Datenpfad") Then DataPath = Params("Datenpfad")
        Dim MandantFolder As String = Path.Combine(DataPath, Params("Berater"), Params("Mandant"))
        If Not Directory.Exists(MandantFolder) Then
            Console.Error.WriteLine("krexport: Berater " & Params("Berater") & " / Mandant " & Params("Mandant") & " nicht gefunden (" & MandantFolder & ").")
            Return 1
        End If
        If Not File.Exists(Path.Combine(MandantFolder, DataFile)) Then
            Console.Error.WriteLine("krexport: Datei " & Path.Combine(MandantFolder, DataFile) & " fehlt.")
            Return 1
        End If

        Dim KontoVon As Long = CLng(Params("KontoVon"))
        Dim KontoBis As Long = CLng(Params("KontoBis"))

        Dim Lines As New List(Of String)
        Dim Header As New List(Of String)
        For I As Integer = 1 To FieldCount
            Header.Add("Feld" & I.ToString)
        Next
        Lines.Add(String.Join(";", Header))

        For Each Line As String In File.ReadAllLines(Path.Combine(MandantFolder, DataFile), _Encoding1252)
            If Line.Trim.Length = 0 Then Continue For
            Dim Konto As Long
            If Not Long.TryParse(Line.Split(";"c)(0).Trim.Trim(""""c), Konto) Then Continue For
            If Konto < KontoVon OrElse Konto > KontoBis Then Continue For
            ' Lines with fewer fields are filled up with empty text fields; longer lines pass unchanged.
            For I As Integer = CountFields(Line) + 1 To FieldCount
                Line &= ";"""""
            Next
            Lines.Add(Line)
        Next

        Directory.CreateDirectory(Params("Zieldatenpfad"))
        File.WriteAllLines(Path.Combine(Params("Zieldatenpfad"), Params("Zieldatei")), Lines, _Encoding1252)
        Return 0
    End Function

    ''' <summary>
    ''' Number of ';' separated fields in a line; a ';' inside double quotes does not separate.
    ''' </summary>
    Private Function CountFields(Line As String) As Integer
        Dim Count As Integer = 1
        Dim InQuotes As Boolean = False
        For Each C As Char In Line
            If C = """"c Then
                InQuotes = Not InQuotes
            ElseIf C = ";"c AndAlso Not InQuotes Then
                Count += 1
            End If
        Next
        Return Count
    End Function

End Module
