' A dialog that asks for a project and a picture name. The caller can prefill both through the
' Project and PictureName properties, shows the window, and reads those properties once it is
' hidden. Picking a project fills the name list with that project folder's file names, minus their
' extensions. OK copies both combo texts into the fields behind the properties, while Cancel
' leaves them as last set.
Imports System.Windows
Imports System.IO
Imports System.Windows.Controls
Imports Helpers

Namespace Brick
Partial Public Class Window_Input_TextName
    Inherits Window

    Dim _project As String
    Dim _pictureName As String
    Dim _files As List(Of String)

    ' Constructeur
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ' Evenement bouton annuler
    Private Sub Btn_Cancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Btn_Cancel.Click
        ' Définir le résultat de la boîte de dialogue
        DialogResult = False
        ' Cacher la fenêtre
        Hide()
    End Sub

    Private Sub Btn_OK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Btn_OK.Click
        ' Définir le résultat de la boîte de dialogue
        DialogResult = True
        ' Fields change only here or through the setters, so after Cancel the properties still
        ' return whatever the caller set.
        _project = CB_Project.Text
        _pictureName = CB_Name.Text
        ' Cacher la fenêtre
        Hide()
    End Sub

    Public Property Project As String
        Get
            Return _project
        End Get
        Set(ByVal value As String)
            _project = value
            ' Pushing the value into the combo box makes the dialog open prefilled.
            CB_Project.Text = _project
        End Set
    End Property

    Public Property PictureName As String
        Get
            Return _pictureName
        End Get
        Set(ByVal value As String)
            _pictureName = value
            CB_Name.Text = _pictureName
        End Set
    End Property

    Public Property Files As List(Of String)
        Get
            ' _Files and _files are the same field, since Visual Basic names ignore case.
            Return _Files
        End Get
        Set(ByVal value As List(Of String))
            _Files = value
        End Set
    End Property

    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        CB_Project.Focus()
    End Sub

    Private Sub CB_Project_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CB_Project.LostFocus
        ' Sender is late-bound, and an index of -1 means the text was typed rather than picked, so
        ' only typed text goes through AppState.Formate.
        If (sender.selectedindex = -1) Then
            sender.text = AppState.Formate(sender.text)
        End If
    End Sub

    Private Sub CB_Project_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles CB_Project.SelectionChanged
        ' Supprimer l'ancienne liste des noms
        CB_Name.ItemsSource = Nothing
        ' Vérifier si l'item existe
        If CB_Project Is Nothing Then
            Return
        Else
            ' Vérifier si l'item est selectionné
            If CB_Project.SelectedItem Is Nothing Then
                Return
            End If
        End If
        ' Obtenir le chemin du projet
        Dim directory As New DirectoryInfo(AppState.DataFolder & "\Projects" & "\" & CB_Project.SelectedItem)
        ' Vérifier l'existence du répertoire
        If directory.Exists Then
            ' Ajouter les noms des images a la liste
            _Files = New List(Of String)
            ' Récupérer la liste des fichiers
            Dim files_picture As FileInfo() = directory.GetFiles
            ' _Files is rebuilt for each selected project. If the folder is missing, the old list
            ' stays in Files while the name combo is left empty.
            For Each file As FileInfo In files_picture
                Dim str As String = file.Name
                ' For "photo.png", the length is 9 and the extension ".png" is 4, giving "photo".
                ' A name with no extension is kept whole.
                str = str.Substring(0, str.Length - file.Extension.Length)
                _Files.Add(str)
            Next
            ' Fournir la source des données
            CB_Name.ItemsSource = _Files
        End If
    End Sub

    Private Sub CB_Project_ToolTipOpening(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles CB_Project.ToolTipOpening
        ' Tooltip handling for both combo boxes is delegated to the shared AppState handler.
        AppState.OnToolTipOpening(sender, e)
    End Sub

    Private Sub CB_Name_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CB_Name.LostFocus
        If (sender.selectedindex = -1) Then
            sender.text = AppState.Formate(sender.text)
        End If
    End Sub

    Private Sub CB_Name_ToolTipOpening(ByVal sender As Object, ByVal e As System.Windows.Controls.ToolTipEventArgs) Handles CB_Name.ToolTipOpening
        AppState.OnToolTipOpening(sender, e)
    End Sub
End Class
End Namespace
