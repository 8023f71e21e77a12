Imports SELVEVEL.My.Resources
Imports dekodiUniversal.Functions
Imports dekodiUniversal



Partial Public Class PaymentRecord
End Class

''' <summary>
''' Handlers take no arguments and receive only the notification, no progress value.
''' </summary>
Public Delegate Sub ShowProgressEventHandler()

''' <summary>
''' Zentrale Klasse des Programms ("Converter"): Datenverzeichnis, Basisdatenbank, allgemeine
''' Einstellungen, Webservices, Lizenz, Messenger, die aktuelle Session und die Mandantenliste.
''' </summary>
Friend Class clsSELVEVELBase
    Implements IDisposable

    ''' <summary>
    ''' Name der Basisdatenbank im Datenverzeichnis
    ''' </summary>
    Friend Const BaseDataBaseFileName As String = "SELVEVEL.XML"

    ''' <summary>
    ''' Der Überbrückungscode ist ungültig.
    ''' </summary>
    Friend Class LicenceBridgingCodeIsInvalidException
        Inherits ApplicationException
    End Class

    ''' <summary>
    ''' Der Überbrückungscode ist abgelaufen.
    ''' </summary>
    Friend Class LicenceBridgingCodeTimeExceededException
        Inherits ApplicationException
    End Class

    ''' <summary>
    ''' Ergebnis einer Prüfung. MessageID -1 bedeutet: in Ordnung.
    ''' </summary>
    Friend Structure ValidateResult
        Public MessageID As Integer
        Public MsgParams As String()
        Public InvalidFieldName As String
        Public LogicObject As Object
    End Structure

    Friend Enum ValdiationLevels
        Import
        Export
        Edit
    End Enum

    Friend Enum ClearLevels
        Import
        ExportOP
        ExportDebtors
        TransformOPsOnly
    End Enum

    ''' <summary>
    ''' Richtung, in der die Debitorennummer gekürzt wird (tabDebtorNoCutDirections)
    ''' </summary>
    Friend Enum DebtorNoCutDirection
        FromLeft = 0
        FromRight = 1
    End Enum

    ''' <summary>
    ''' Buchhaltungssysteme (tabBookkeepingSystems)
    ''' </summary>
    Friend Enum BookkeepingSystemsID
        None = -1
        DATEV = 0
        Addison = 1
    End Enum

    ''' <summary>
    ''' SELVEVEL-Factoringarten (tabSELVEVELFactoringTypes)
    ''' </summary>
    Friend Enum SELVEVELFactoringyTypeID
        Cooperative = 0
        Comfort = 1
    End Enum

    Friend Event ASPModusActivated()
    Friend Event ASPModusDeactivated()

    Private _Messenger As ixnoviaUniversal.Messenger = Nothing
    Private _DataPath As String = ""
    Private _DataSet As dtsSELVEVELBase = Nothing
    Private _GeneralSettings As clsGeneralSettings = Nothing
    Private _WebServices As dekodiUniversal.Web.WebServices = Nothing
    Private _Licence As clsLicencing = Nothing
    ''' <summary>
    ''' Die aktuelle Session; WithEvents, damit die Mandantenliste Änderungen von Nummer und Name folgt.
    ''' </summary>
    Private WithEvents _Session As clsSELVEVELSession = Nothing
    Private _ByPassLicencingUntilDateTime As Date
    Private _DisposedValue As Boolean

    ''' <summary>
    ''' Messenger aus dem eingebetteten Meldungskatalog, Datenverzeichnis (Umgebungsvariable
    ''' SELVEVEL_DATAPATH, sonst Anwendungsdaten\SELVEVEL), Aktualisierung und Laden der
    ''' Basisdatenbank, allgemeine Einstellungen, Webservices und Lizenz. Die Lizenz wird hier
    ''' nur gelesen, nicht geprüft.
    ''' </summary>
    Friend Sub New()
        Using Catalogue As New IO.StreamReader(GetType(clsSELVEVELBase).Assembly.GetManifestResourceStream("SELVEVEL.Messages.txt"), System.Text.Encoding.UTF8)
            _Messenger = New ixnoviaUniversal.Messenger(Catalogue)
        End Using

        _DataPath = Environment.GetEnvironmentVariable("SELVEVEL_DATAPATH")
        If String.IsNullOrEmpty(_DataPath) Then
            _DataPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SELVEVEL")
        End If
        _DataPath = _DataPath.TrimEnd("\"c, "/"c)
        If Not IO.Directory.Exists(_DataPath) Then IO.Directory.CreateDirectory(_DataPath)

        LoadDataBase()

        _GeneralSettings = New clsGeneralSettings(Me)

        _Licence = New clsLicencing(Me)

        _WebServices = New dekodiUniversal.Web.WebServices()
        ConfigureWebServices()
    End Sub

    ''' <summary>
    ''' Liest die Basisdatenbank; eine ältere Version wird vorher mit dem Updater (samt aller
    ''' Mandantendateien) aktualisiert. Fehlt die Datei, wird sie mit den Standardwerten angelegt.
    ''' </summary>
    Private Sub LoadDataBase()
        Dim FileName As String = _DataPath & "\" & BaseDataBaseFileName

        _DataSet = New dtsSELVEVELBase

        If IO.File.Exists(FileName) Then
            Dim FileVersion As String
            Using RawDataSet As New DataSet
                RawDataSet.ReadXml(FileName)
                FileVersion = RawDataSet.Tables("tabDataBaseVersion").Rows(0)("Version").ToString.Trim
            End Using
            If FileVersion <> DataBaseVersion Then
                Dim Updater As New clsSELVEVELUpdater(Me)
                Updater.Update(FileName, FileVersion, DataBaseVersion)
            End If
            _DataSet.ReadXml(FileName, XmlReadMode.IgnoreSchema)
            _DataSet.AcceptChanges()
        Else
            CreateDataBase()
            SaveDataBase()
        End If
    End Sub

    ''' <summary>
    ''' Erzeugt die Standardwerte in der leeren Basisdatenbank
    ''' </summary>
    Private Sub CreateDataBase()
        With _DataSet
            Dim GeneralSettingsRow As dtsSELVEVELBase.tabGeneralSettingsRow = .tabGeneralSettings.NewtabGeneralSettingsRow
            With GeneralSettingsRow
                .dekodiWebServicesTimeout = 30000
                .ProxyIP = ""
                .ProxyPort = 0
                .ProxyUserName = ""
                .ProxyPassword = ""
                .ASPMode = False
                .ActivateASPModeFromStart = False
                .MaximumAttempts = 5
            End With
            .tabGeneralSettings.AddtabGeneralSettingsRow(GeneralSettingsRow)

            .tabBookkeepingSystems.AddtabBookkeepingSystemsRow(BookkeepingSystemsID.DATEV, "DATEV")
            .tabBookkeepingSystems.AddtabBookkeepingSystemsRow(BookkeepingSystemsID.Addison, "Addison")

            .tabSELVEVELFactoringTypes.AddtabSELVEVELFactoringTypesRow(SELVEVELFactoringyTypeID.Cooperative, "Kooperatives Factoring")
            .tabSELVEVELFactoringTypes.AddtabSELVEVELFactoringTypesRow(SELVEVELFactoringyTypeID.Comfort, "Komfort-Factoring")

            .tabOperatorInfos.AddtabOperatorInfosRow(0, "nicht ausgewählt", True)
            .tabOperatorInfos.AddtabOperatorInfosRow(1, "enthält", True)
            .tabOperatorInfos.AddtabOperatorInfosRow(2, "enthält nicht", True)
            .tabOperatorInfos.AddtabOperatorInfosRow(3, "ist leer", False)
            .tabOperatorInfos.AddtabOperatorInfosRow(4, "ist nicht leer", False)
            .tabOperatorInfos.AddtabOperatorInfosRow(5, "beginnt mit", True)
            .tabOperatorInfos.AddtabOperatorInfosRow(6, "endet mit", True)
            .tabOperatorInfos.AddtabOperatorInfosRow(7, "ist gleich", True)
            .tabOperatorInfos.AddtabOperatorInfosRow(8, "ist nicht gleich", True)

            .tabDebtorNoCutDirections.AddtabDebtorNoCutDirectionsRow(DebtorNoCutDirection.FromLeft, "von links")
            .tabDebtorNoCutDirections.AddtabDebtorNoCutDirectionsRow(DebtorNoCutDirection.FromRight, "von rechts")

            .tabDataBaseVersion.AddtabDataBaseVersionRow(DataBaseVersion)

            .AcceptChanges()
        End With
    End Sub

    ''' <summary>
    ''' Schreibt die Basisdatenbank. Die Zeilen werden direkt mit AcceptChanges bearbeitet, daher
    ''' wird immer geschrieben.
    ''' </summary>
    Private Sub SaveDataBase()
        _DataSet.WriteXml(_DataPath & "\" & BaseDataBaseFileName)
    End Sub

    ''' <summary>
    ''' Überträgt Kundennummer der Lizenz sowie Timeout und Proxy aus den allgemeinen Einstellungen
    ''' auf die Webservices.
    ''' </summary>
    Private Sub ConfigureWebServices()
        _WebServices.CustomerNo = _Licence.CustomerNo
        With _GeneralSettings.GeneralSettingsRow
            _WebServices.Timeout = .dekodiWebServicesTimeout
            _WebServices.ProxyIP = .ProxyIP
            _WebServices.ProxyPort = .ProxyPort
            _WebServices.ProxyUserName = .ProxyUserName
            _WebServices.ProxyPassword = .ProxyPassword
        End With
    End Sub

#Region "Properties"
    Friend ReadOnly Property Messenger As ixnoviaUniversal.Messenger
        Get
            Return _Messenger
        End Get
    End Property

    ''' <summary>
    ''' Datenverzeichnis ohne abschließendes "\"
    ''' </summary>
    Friend ReadOnly Property DataPath As String
        Get
            Return _DataPath
        End Get
    End Property

    ''' <summary>
    ''' Die Datenbankversion, die Basis- und Mandantendateien haben müssen
    ''' </summary>
    Friend ReadOnly Property DataBaseVersion As String
        Get
            Return "18.3.1"
        End Get
    End Property

    ''' <summary>
    ''' Name der Sperrdatei der XML-Datenbanken
    ''' </summary>
    Friend ReadOnly Property LockFileName As String
        Get
            Return "SELVEVEL.LCK"
        End Get
    End Property

    ''' <summary>
    ''' Schlüssel, mit dem die Lizenzdatei und der Überbrückungscode entschlüsselt werden. Steht für
    ''' den Schlüssel des Herstellers, der nicht bekannt ist: ersatzweise ein bei jedem Start neuer
    ''' Zufallsschlüssel, so dass sich keine Lizenzdatei und kein Code dafür herstellen lässt und
    ''' die Lizenzprüfung in Kraft bleibt.
    ''' </summary>
    Friend ReadOnly Property CSSLayer As String = Guid.NewGuid.ToString("N")

    Friend ReadOnly Property DataSet As dtsSELVEVELBase
        Get
            Return _DataSet
        End Get
    End Property

    Friend ReadOnly Property GeneralSettings As clsGeneralSettings
        Get
            Return _GeneralSettings
        End Get
    End Property

    Friend ReadOnly Property WebServices As dekodiUniversal.Web.WebServices
        Get
            Return _WebServices
        End Get
    End Property

    Friend ReadOnly Property Licence As clsLicencing
        Get
            Return _Licence
        End Get
    End Property

    ''' <summary>
    ''' Die aktuelle Session oder Nothing
    ''' </summary>
    Friend ReadOnly Property Session As clsSELVEVELSession
        Get
            Return _Session
        End Get
    End Property

    ''' <summary>
    ''' Liste der Kürzungsrichtungen der Debitorennummer (DebtorNoCutDirection, Description)
    ''' </summary>
    Friend ReadOnly Property DebtorNoCutDirectionTable As dtsSELVEVELBase.tabDebtorNoCutDirectionsDataTable
        Get
            Return _DataSet.tabDebtorNoCutDirections
        End Get
    End Property

    ''' <summary>
    ''' Liste der Monate 1 bis 12 in der Spalte "No"
    ''' </summary>
    Friend ReadOnly Property GetMonthListTable As DataTable
        Get
            Dim MonthList As New DataTable("MonthList")
            MonthList.Columns.Add("No", GetType(Integer))
            For Month As Integer = 1 To 12
                MonthList.Rows.Add(Month)
            Next
            Return MonthList
        End Get
    End Property

    ''' <summary>
    ''' Lizenzprüfung überbrückt bis zu diesem Zeitpunkt (gesetzt mit LicenceBridgingCode)
    ''' </summary>
    Friend ReadOnly Property ByPassLicencingUntilDateTime As Date
        Get
            Return _ByPassLicencingUntilDateTime
        End Get
    End Property

    ''' <summary>
    ''' Überbrückungscode: mit CSSLayer verschlüsselt "Kundennummer;dd.MM.yyyy HH:mm". Die
    ''' Kundennummer muss die der Lizenz sein, der Zeitpunkt in der Zukunft liegen; er wird zu
    ''' ByPassLicencingUntilDateTime.
    ''' </summary>
    ''' <exception cref="LicenceBridgingCodeIsInvalidException">Code nicht lesbar oder falsche Kundennummer</exception>
    ''' <exception cref="LicenceBridgingCodeTimeExceededException">Zeitpunkt überschritten</exception>
    Friend WriteOnly Property LicenceBridgingCode As String
        Set(value As String)
            Dim CodeParts() As String
            Try
                CodeParts = dekodiUniversal.Strings.DecryptString(CSSLayer, value).Split(";"c)
            Catch ex As Exception
                Throw New LicenceBridgingCodeIsInvalidException
            End Try

            Dim CodeCustomerNo As Integer = 0
            Dim UntilDateTime As Date
            If CodeParts.Length <> 2 _
            OrElse Not Integer.TryParse(CodeParts(0).Trim, CodeCustomerNo) _
            OrElse CodeCustomerNo <= 0 OrElse CodeCustomerNo <> _Licence.CustomerNo _
            OrElse Not Date.TryParseExact(CodeParts(1).Trim, "dd.MM.yyyy HH:mm", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, UntilDateTime) Then
                Throw New LicenceBridgingCodeIsInvalidException
            End If

            If UntilDateTime <= Now Then Throw New LicenceBridgingCodeTimeExceededException

            _ByPassLicencingUntilDateTime = UntilDateTime
        End Set
    End Property
#End Region

#Region "Mandates"
    ''' <summary>
    ''' Legt einen Mandanten an und öffnet ihn als aktuelle Session. False, wenn die Höchstzahl
    ''' der Mandanten (GeneralSettingsRow.MaximumAttempts) erreicht ist.
    ''' </summary>
    Friend Function CreateMandate(MandateNo As Integer, MandateName As String) As Boolean
        If _DataSet.tabMandateList.Count >= _GeneralSettings.GeneralSettingsRow.MaximumAttempts Then Return False

        CloseSession()

        Dim NewMandateID As Integer = 1
        For Each Mandate As dtsSELVEVELBase.tabMandateListRow In _DataSet.tabMandateList
            If Mandate.MandateID >= NewMandateID Then NewMandateID = Mandate.MandateID + 1
        Next
        _DataSet.tabMandateList.AddtabMandateListRow(NewMandateID, MandateNo, MandateName)
        _DataSet.tabMandateList.AcceptChanges()
        SaveDataBase()

        OpenMandate(NewMandateID)
        ' Eine neue Mandantendatei bekommt die Mandantennummer 1.
        With _Session.MandateSettings.MandateSettingsRow
            .MandateNo = MandateNo
            .AcceptChanges()
        End With
        _Session.Save(False)

        Return True
    End Function

    ''' <summary>
    ''' Speichert und schließt die aktuelle Session und öffnet die des Mandanten. Schlägt das Öffnen
    ''' fehl (MandateLockedException, SessionInitFailedException, UserAbortedException), ist Session
    ''' Nothing.
    ''' </summary>
    Friend Sub OpenMandate(MandateID As Integer)
        CloseSession()
        _Session = New clsSELVEVELSession(Me, _DataPath, MandateID, True)
    End Sub

    ''' <summary>
    ''' Löscht die Datei und den Listeneintrag des aktuellen Mandanten; Session ist danach Nothing.
    ''' </summary>
    Friend Sub DeleteMandate()
        Dim MandateID As Integer = _Session.MandateID

        _Session.DeleteDataSet()
        _Session.Dispose()
        _Session = Nothing

        _DataSet.tabMandateList.FindByMandateID(MandateID).Delete()
        _DataSet.tabMandateList.AcceptChanges()
        SaveDataBase()
    End Sub

    ''' <summary>
    ''' Speichert und schließt die aktuelle Session (gibt die Sperre frei).
    ''' </summary>
    Friend Sub CloseSession()
        If _Session IsNot Nothing Then
            Dim OldSession As clsSELVEVELSession = _Session
            _Session = Nothing
            OldSession.Save(False)
            OldSession.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Speichert die Basisdatenbank und die aktuelle Session.
    ''' </summary>
    Friend Sub Save()
        SaveDataBase()
        ' Die allgemeinen Einstellungen können sich geändert haben.
        ConfigureWebServices()
        If _Session IsNot Nothing Then _Session.Save(False)
    End Sub

    ''' <summary>
    ''' Mandantennummer und -name in der Mandantenliste nachführen
    ''' </summary>
    Private Sub _Session_MandateSettingsChanged(NewMandateNo As Integer, NewMandateName As String) Handles _Session.MandateSettingsChanged
        With _DataSet.tabMandateList.FindByMandateID(_Session.MandateID)
            .MandateNo = NewMandateNo
            .MandateName = NewMandateName
            .AcceptChanges()
        End With
    End Sub

    ''' <summary>
    ''' Entfernt verwaiste Sperrdateien der XML-Datenbanken im Datenverzeichnis. Die Sperre der
    ''' aktuellen Session bleibt.
    ''' </summary>
    Friend Sub XMLUnlock()
        ' Der Datenbankmanager legt zu "7.XML" die Sperrdatei "7_" & LockFileName an.
        Dim CurrentLockFile As String = ""
        If _Session IsNot Nothing Then CurrentLockFile = _Session.MandateID.ToString & "_" & LockFileName

        For Each LockFile As String In IO.Directory.GetFiles(_DataPath, "*_" & LockFileName)
            If Not String.Equals(IO.Path.GetFileName(LockFile), CurrentLockFile, StringComparison.OrdinalIgnoreCase) Then
                IO.File.Delete(LockFile)
            End If
        Next
    End Sub
#End Region

#Region "Licence"
    ''' <summary>
    ''' Übernimmt die gewählte Lizenzdatei ins Datenverzeichnis (die bisherige bleibt als
    ''' SELVEVEL_OLD.LIC) und liest sie neu. Fehler werden hier gemeldet; dann gilt wieder die
    ''' bisherige Datei und das Ergebnis ist False.
    ''' </summary>
    Friend Function GetNewLicence(FileName As String) As Boolean
        Dim LicFileName As String = _DataPath & "\" & clsLicencing.SELVEVELLicFileName
        Dim BackupFileName As String = _DataPath & "\" & clsLicencing.SELVEVELLicFileNameBackup
        Dim HadLicence As Boolean = IO.File.Exists(LicFileName)

        Try
            If HadLicence Then IO.File.Copy(LicFileName, BackupFileName, True)
            IO.File.Copy(FileName, LicFileName, True)
        Catch ex As Exception
            _Messenger.Message(880).Show(FileName, ex.Message)
            Return False
        End Try

        _Licence.ReadLicfile()
        If _Licence.CustomerNo > 0 Then
            _WebServices.CustomerNo = _Licence.CustomerNo
            Return True
        End If

        ' Die neue Datei enthält keine lesbaren Lizenzangaben: die bisherige gilt wieder.
        If HadLicence Then
            IO.File.Copy(BackupFileName, LicFileName, True)
        Else
            IO.File.Delete(LicFileName)
        End If
        _Licence.ReadLicfile()
        _Messenger.Message(881).Show(FileName)
        Return False
    End Function
#End Region

#Region "ASP"
    Friend Sub OnASPModusActivated()
        RaiseEvent ASPModusActivated()
    End Sub

    Friend Sub OnASPModusDeactivated()
        RaiseEvent ASPModusDeactivated()
    End Sub
#End Region

#Region "IDisposable Support"
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _DisposedValue Then
            If disposing Then
                CloseSession()
                If _Licence IsNot Nothing Then _Licence.Dispose()
                If _GeneralSettings IsNot Nothing Then _GeneralSettings.Dispose()
            End If
        End If
        _DisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

''' <summary>
''' Buchungsschlüssel eines OPs: BookingKey 0 = keiner (dann Errortext), sonst 10, 20, 60 oder 65;
''' Sign "+" oder "-".
''' </summary>
Friend Structure GetSELVEVELBookingKeyResult
    Public BookingKey As Integer
    Public Sign As String
    Public Errortext As String
End Structure
