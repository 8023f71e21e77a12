' Replacement for the XML database manager of the maker's shared library ixnoviaUniversal: keeps
' one DataSet in an XML file of a data folder, with a lock file, auto-backup and an optional
' progress window.
Imports System.Data
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Namespace ixnoviaUniversal

    ''' <summary>
    ''' Loads and saves a DataSet as a plain XML file (DataSet.WriteXml without schema) in a
    ''' folder. While the manager holds the database, a lock file beside it, named
    ''' "&lt;file name without extension&gt;_&lt;LockFileName&gt;" (e.g. "7_SELVEVEL.LCK" for
    ''' "7.XML"), keeps every other manager from opening it; Close and Dispose remove the lock file.
    ''' </summary>
    Public Class xmlDBManager
        Implements IDisposable

#Region "Exceptions"

        ''' <summary>The database is locked by another user or program.</summary>
        Public Class DataBaseIsLockedException
            Inherits ApplicationException
            Public Sub New(LockFile As String)
                MyBase.New("Die Datenbank ist gesperrt (Sperrdatei " & LockFile & ").")
            End Sub
        End Class

        ''' <summary>The lock file could not be written.</summary>
        Public Class DataBaseCanNotLockException
            Inherits ApplicationException
            Public Sub New(LockFile As String, InnerException As Exception)
                MyBase.New("Die Sperrdatei " & LockFile & " kann nicht angelegt werden: " & InnerException.Message, InnerException)
            End Sub
        End Class

        ''' <summary>The lock file could not be removed.</summary>
        Public Class DataBaseCanNotUnlockException
            Inherits ApplicationException
            Public Sub New(LockFile As String, InnerException As Exception)
                MyBase.New("Die Sperrdatei " & LockFile & " kann nicht gelöscht werden: " & InnerException.Message, InnerException)
            End Sub
        End Class

        ''' <summary>A missing database could not be created.</summary>
        Public Class DataBaseCreateException
            Inherits ApplicationException
            Public Sub New(FileName As String, InnerException As Exception)
                MyBase.New("Die Datenbank " & FileName & " kann nicht angelegt werden: " & InnerException.Message, InnerException)
            End Sub
        End Class

        ''' <summary>The user cancelled loading in the progress window.</summary>
        Public Class UserAbortedException
            Inherits ApplicationException
            Public Sub New()
                MyBase.New("Das Laden der Datenbank wurde abgebrochen.")
            End Sub
        End Class

#End Region

        ''' <summary>Fills a new, empty DataSet with its default rows.</summary>
        Public Delegate Sub CreateDataBaseHandler(DataSetToFill As DataSet)

        Private ReadOnly _Folder As String
        Private ReadOnly _DataSet As DataSet
        Private ReadOnly _FileName As String
        Private ReadOnly _LockFile As String
        Private ReadOnly _CreateDataBase As CreateDataBaseHandler
        Private ReadOnly _ProgressOwner As IWin32Window

        Private _HasLock As Boolean
        Private _IsReadonly As Boolean
        Private _IsDeleted As Boolean
        Private _IsClosed As Boolean

        ''' <summary>
        ''' RegistryPath is the data folder. DataBaseVersion is the version the caller expects;
        ''' the caller checks it against the loaded data itself. ProgressOwner is the window the
        ''' progress window belongs to (Nothing for none).
        ''' </summary>
        Public Sub New(RegistryPath As String, DataSet As DataSet, FileName As String, DataBaseVersion As String, LockFileName As String, CreateDataBase As CreateDataBaseHandler, Optional ProgressOwner As IWin32Window = Nothing)
            _Folder = RegistryPath
            _DataSet = DataSet
            _FileName = FileName
            _LockFile = Path.Combine(RegistryPath, Path.GetFileNameWithoutExtension(FileName) & "_" & LockFileName)
            _CreateDataBase = CreateDataBase
            _ProgressOwner = ProgressOwner
        End Sub

#Region "Settings and state"

        ''' <summary>
        ''' When True, a database locked by someone else is loaded read-only instead of raising
        ''' DataBaseIsLockedException.
        ''' </summary>
        Public Property LoadWhenLocked As Boolean

        ''' <summary>
        ''' When True, saving a database loaded read-only raises DataBaseIsLockedException; when
        ''' False such a save is skipped.
        ''' </summary>
        Public Property ThrowExceptionWhenLocked As Boolean

        ''' <summary>When True, loading and saving show a progress window.</summary>
        Public Property EnableProgressForms As Boolean

        ''' <summary>When True, Load creates a missing database through the create callback.</summary>
        Public Property CreateIfDoesntExist As Boolean

        ''' <summary>Shortest time in milliseconds the progress window stays open.</summary>
        Public Property MinimumShowTime As Integer

        ''' <summary>File name (in the data folder) AutoBackUp copies the database to.</summary>
        Public Property AutoBackupFileName As String

        ''' <summary>True when the database was loaded while someone else held it.</summary>
        Public ReadOnly Property IsReadonly As Boolean
            Get
                Return _IsReadonly
            End Get
        End Property

        ''' <summary>True after Delete.</summary>
        Public ReadOnly Property IsDeleted As Boolean
            Get
                Return _IsDeleted
            End Get
        End Property

        Private ReadOnly Property DataBaseFile As String
            Get
                Return Path.Combine(_Folder, _FileName)
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Locks the database and loads it into the DataSet. A missing file is created through
        ''' the callback and saved at once when CreateIfDoesntExist is set. On any failure the lock
        ''' is given back.
        ''' </summary>
        Public Sub Load()
            Using Progress As ProgressWindow = OpenProgress("Die Daten werden geladen …", True)
                TakeLock()
                Try
                    _DataSet.Clear()
                    If File.Exists(DataBaseFile) Then
                        _DataSet.ReadXml(DataBaseFile, XmlReadMode.IgnoreSchema)
                        _DataSet.AcceptChanges()
                    ElseIf CreateIfDoesntExist AndAlso Not _IsReadonly Then
                        Try
                            _CreateDataBase(_DataSet)
                            WriteFile()
                        Catch ex As Exception
                            Throw New DataBaseCreateException(DataBaseFile, ex)
                        End Try
                    Else
                        Throw New FileNotFoundException("Die Datenbank " & DataBaseFile & " existiert nicht.", DataBaseFile)
                    End If
                    If Progress IsNot Nothing Then Progress.Finish()
                Catch
                    Try
                        ReleaseLock()
                    Catch ex As DataBaseCanNotUnlockException
                        ' The load error is the one to report.
                    End Try
                    Throw
                End Try
            End Using
        End Sub

        ''' <summary>Copies the database file to AutoBackupFileName in the same folder.</summary>
        Public Sub AutoBackUp()
            File.Copy(DataBaseFile, Path.Combine(_Folder, AutoBackupFileName), True)
        End Sub

        ''' <summary>
        ''' Writes the DataSet to the database file. Emergency saves (e.g. while the program ends
        ''' after an error) show no progress window. A read-only database is not written; see
        ''' ThrowExceptionWhenLocked.
        ''' </summary>
        Public Sub Save(Emergency As Boolean)
            If _IsDeleted OrElse _IsClosed Then Throw New InvalidOperationException("Die Datenbank " & DataBaseFile & " ist geschlossen oder gelöscht.")
            If _IsReadonly Then
                If ThrowExceptionWhenLocked Then Throw New DataBaseIsLockedException(_LockFile)
                Exit Sub
            End If
            Using Progress As ProgressWindow = If(Emergency, Nothing, OpenProgress("Die Daten werden gespeichert …", False))
                WriteFile()
                If Progress IsNot Nothing Then Progress.Finish()
            End Using
        End Sub

        ''' <summary>Deletes the database file; the DataSet stays as it is.</summary>
        Public Sub Delete()
            File.Delete(DataBaseFile)
            _IsDeleted = True
        End Sub

        ''' <summary>Gives the database free (removes the lock file).</summary>
        Public Sub Close()
            ReleaseLock()
            _IsClosed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not _IsClosed Then Close()
        End Sub

        Private Sub WriteFile()
            _DataSet.WriteXml(DataBaseFile, XmlWriteMode.IgnoreSchema)
        End Sub

        ''' <summary>
        ''' Creates the lock file; it must not exist yet. When it does, the database is locked:
        ''' read-only with LoadWhenLocked, otherwise DataBaseIsLockedException.
        ''' </summary>
        Private Sub TakeLock()
            If _HasLock Then Exit Sub
            Try
                Using Writer As New StreamWriter(New FileStream(_LockFile, FileMode.CreateNew, FileAccess.Write, FileShare.None))
                    Writer.WriteLine(Environment.UserName & ";" & Environment.MachineName & ";" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                End Using
                _HasLock = True
                _IsReadonly = False
            Catch ex As IOException When File.Exists(_LockFile)
                If Not LoadWhenLocked Then Throw New DataBaseIsLockedException(_LockFile)
                _IsReadonly = True
            Catch ex As Exception
                Throw New DataBaseCanNotLockException(_LockFile, ex)
            End Try
        End Sub

        Private Sub ReleaseLock()
            If Not _HasLock Then Exit Sub
            Try
                File.Delete(_LockFile)
            Catch ex As Exception
                Throw New DataBaseCanNotUnlockException(_LockFile, ex)
            End Try
            _HasLock = False
        End Sub

        Private Function OpenProgress(Text As String, CanCancel As Boolean) As ProgressWindow
            If Not EnableProgressForms Then Return Nothing
            Return New ProgressWindow(Text, CanCancel, _ProgressOwner, MinimumShowTime)
        End Function

#End Region

        ''' <summary>
        ''' A small window saying what is being done, open for at least the minimum time. While
        ''' loading it offers "Abbrechen"; Finish then raises UserAbortedException.
        ''' </summary>
        Private NotInheritable Class ProgressWindow
            Implements IDisposable

            Private ReadOnly _Form As Form
            Private ReadOnly _Started As Date
            Private ReadOnly _MinimumShowTime As Integer
            Private _Cancelled As Boolean

            Public Sub New(Text As String, CanCancel As Boolean, Owner As IWin32Window, MinimumShowTime As Integer)
                _MinimumShowTime = MinimumShowTime
                _Form = New Form With {
                    .Text = "SELVEVEL",
                    .FormBorderStyle = FormBorderStyle.FixedDialog,
                    .ControlBox = False,
                    .ShowInTaskbar = False,
                    .StartPosition = FormStartPosition.CenterScreen,
                    .ClientSize = New Size(320, 90)
                }
                _Form.Controls.Add(New Label With {.Text = Text, .Location = New Point(12, 15), .Size = New Size(296, 20)})
                If CanCancel Then
                    Dim CancelButton As New Button With {.Text = "Abbrechen", .Location = New Point(233, 55), .Size = New Size(75, 23)}
                    AddHandler CancelButton.Click, Sub() _Cancelled = True
                    _Form.Controls.Add(CancelButton)
                End If
                _Form.Show(Owner)
                _Form.Refresh()
                _Started = Date.Now
            End Sub

            ''' <summary>Waits out the minimum time; raises UserAbortedException after "Abbrechen".</summary>
            Public Sub Finish()
                Do While Not _Cancelled AndAlso (Date.Now - _Started).TotalMilliseconds < _MinimumShowTime
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                Loop
                Application.DoEvents()
                If _Cancelled Then Throw New UserAbortedException
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                _Form.Close()
                _Form.Dispose()
            End Sub

        End Class

    End Class

End Namespace
