Imports System.IO
Imports System.Text

Public Class SettingsManager

    ' -------------------------------------------------------------
    ' SettingsManager
    '
    ' Purpose:
    '   Handles all interaction with the CCTB_settings.ini file.
    '   - Stores current working ini values in memory
    '   - Reads/writes to disk under LocalApplicationData\CCTB_settings\
    '
    ' Structure:
    '   Properties        - PubFolder, FPini (current values)
    '   Path handling     - BasePath, AppPath, IniPath
    '   Methods           - EnsureSettingsFolder, ReadIni, WriteIni
    ' -------------------------------------------------------------

    Private Const INI_PUBLISH_FOLDER As String = "[PUBLISH_FOLDER]"
    Private Const INI_FLATPATTERN_INI As String = "[FLATPATTERN_INI]"

    ' --- Current values in memory ---
    Private _PubFolder As String
    Private _FPini As String

    Public Property PubFolder As String
        Get
            Return _PubFolder
        End Get
        Set(value As String)
            _PubFolder = value
        End Set
    End Property

    Public Property FPini As String
        Get
            Return _FPini
        End Get
        Set(value As String)
            _FPini = value
        End Set
    End Property

    ' --- Path helpers ---
    Public ReadOnly Property BasePath As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        End Get
    End Property

    Public ReadOnly Property AppPath As String
        Get
            ' The trailing backslash lets IniPath append the file name directly, giving
            ' <LocalApplicationData>\CCTB_settings\CCTB_settings.ini.
            Return BasePath & "\CCTB_settings\"
        End Get
    End Property

    Public ReadOnly Property IniPath As String
        Get
            Return AppPath & "CCTB_settings.ini"
        End Get
    End Property

    ' --- Ensure the settings folder exists; create it if not ---
    Public Sub EnsureSettingsFolder()
        If Not My.Computer.FileSystem.DirectoryExists(AppPath) Then
            Try
                My.Computer.FileSystem.CreateDirectory(AppPath)
            Catch ex As Exception
                MsgBox("Can't create path for settings")
            End Try
        End If
    End Sub

    ' --- Read settings from ini file and put in PubFolder/FPini ---
    Public Sub ReadIni()
        EnsureSettingsFolder()

        ' If the .ini file doesn't exist → set defaults
        If Not File.Exists(IniPath) Then
            PubFolder = "-"
            FPini = "-"
        End If

        Try
            Dim lines() As String = File.ReadAllLines(IniPath)

            If lines.Length >= 4 Then
                PubFolder = lines(1).Trim()
                FPini = lines(3).Trim()
            Else
                PubFolder = "-"
                FPini = "-"
            End If
        Catch ex As Exception
            PubFolder = "-"
            FPini = "-"
        End Try
    End Sub

    ' --- Writes PubFolder/FPini to ini-file ---
    Public Sub WriteIni()
        EnsureSettingsFolder()

        ' Null or blank values are stored as "-", the same marker ReadIni uses for unset, so the
        ' file always has four lines.
        Dim publish As String = If(String.IsNullOrWhiteSpace(PubFolder), "-", PubFolder)
        Dim flatPatternIni As String = If(String.IsNullOrWhiteSpace(FPini), "-", FPini)

        Dim ini As New StringBuilder(1024)

        ini.Clear()
        ini.AppendLine(INI_PUBLISH_FOLDER)
        ini.AppendLine(publish)
        ini.AppendLine(INI_FLATPATTERN_INI)
        ini.AppendLine(flatPatternIni)


        Try
            ' Replaces the whole file each time; Encoding.UTF8 writes a byte order mark, which
            ' ReadAllLines detects.
            File.WriteAllText(IniPath, ini.ToString(), Encoding.UTF8)
        Catch ex As Exception
            MsgBox("Can't write settings")
        End Try
    End Sub

End Class
