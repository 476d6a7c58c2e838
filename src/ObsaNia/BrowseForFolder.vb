Option Explicit On
Option Strict On

''' <summary>
''' Lets the user pick a folder, starting at StartPath. ShowDialog returns OK with the chosen
''' folder in Path; Cancel leaves Path as it was.
''' </summary>
Public Class BrowseForFolder

    Public Enum Locations
        Desktop = Environment.SpecialFolder.Desktop
    End Enum

    ''' <summary>
    ''' RestrictToFilesystem offers only folders of the file system.
    ''' </summary>
    Public Enum Styles
        RestrictToFilesystem = 1
    End Enum

    Private mDescription As String = ""
    Private mStartPath As Locations = Locations.Desktop
    Private mStyle As Styles = Styles.RestrictToFilesystem
    Private mPath As String = ""

    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(ByVal Value As String)
            mDescription = Value
        End Set
    End Property

    Public Property StartPath() As Locations
        Get
            Return mStartPath
        End Get
        Set(ByVal Value As Locations)
            mStartPath = Value
        End Set
    End Property

    Public Property Style() As Styles
        Get
            Return mStyle
        End Get
        Set(ByVal Value As Styles)
            mStyle = Value
        End Set
    End Property

    Public ReadOnly Property Path() As String
        Get
            Return mPath
        End Get
    End Property

    Public Function ShowDialog() As DialogResult
        Using FBD As New FolderBrowserDialog
            With FBD
                .Description = mDescription
                .RootFolder = CType(mStartPath, Environment.SpecialFolder)
                ShowDialog = .ShowDialog()
                If ShowDialog = DialogResult.OK Then mPath = .SelectedPath
            End With
        End Using
    End Function

End Class
