' Stand-in for the maker's library JFCollectionEditor: written from 002's callers.

Imports System.Collections
Imports System.Windows.Forms

Namespace JFCollectionEditor

    ''' <summary>
    ''' Modal dialog that edits a List(Of T) in place: the items in a list box, the selected one in a
    ''' property grid, Add and Remove, Load and Save of the whole list as an XML file, OK and Cancel.
    ''' </summary>
    Public Class JFCollectionEditorForm
        Inherits Form

        Friend WithEvents ListBoxItems As New ListBox
        Friend WithEvents PropertyGridItem As New PropertyGrid
        Friend WithEvents ButtonAdd As New Button
        Friend WithEvents ButtonRemove As New Button
        Friend WithEvents ButtonLoad As New Button
        Friend WithEvents ButtonSave As New Button
        Friend WithEvents ButtonOK As New Button
        Friend WithEvents ButtonCancel As New Button

        Private List_lp As IList
        Private ElementType_lp As Type
        Private FileExt_lp As String = ".xml"
        Private FilesDir_lp As String
        Private FileName_lp As String = ""

        Public Sub New()
            Me.Size = New Drawing.Size(700, 450)
            Me.StartPosition = FormStartPosition.CenterParent

            ListBoxItems.Dock = DockStyle.Left
            ListBoxItems.Width = 250
            ListBoxItems.IntegralHeight = False
            PropertyGridItem.Dock = DockStyle.Fill

            Dim ButtonPanel As New FlowLayoutPanel
            ButtonPanel.Dock = DockStyle.Bottom
            ButtonPanel.Height = 36
            ButtonAdd.Text = "Add"
            ButtonRemove.Text = "Remove"
            ButtonLoad.Text = "Load..."
            ButtonSave.Text = "Save..."
            ButtonOK.Text = "OK"
            ButtonCancel.Text = "Cancel"
            ButtonOK.DialogResult = DialogResult.OK
            ButtonCancel.DialogResult = DialogResult.Cancel
            ButtonPanel.Controls.AddRange(New Control() {ButtonAdd, ButtonRemove, ButtonLoad, ButtonSave, ButtonOK, ButtonCancel})

            ' The filled control goes first so that the docked ones take their space before it.
            Me.Controls.Add(PropertyGridItem)
            Me.Controls.Add(ListBoxItems)
            Me.Controls.Add(ButtonPanel)

            Me.AcceptButton = ButtonOK
            Me.CancelButton = ButtonCancel
        End Sub

        ''' <summary>
        ''' list is a List(Of T); textTitle is the window title, textKey names the file offered on
        ''' Save. Files go to filesDir, or to exportImportDir when filesDir is empty.
        ''' </summary>
        Public Sub New(ByVal list As Object, ByVal fileExt As String, ByVal filesDir As String, ByVal exportImportDir As String, ByVal textTitle As String, ByVal textKey As String)
            Me.New()
            If String.IsNullOrEmpty(filesDir) Then filesDir = exportImportDir
            ListSet(CType(list, IList), ListElementTypeGet(list.GetType), fileExt, filesDir)
            Me.Text = textTitle
            FileName_lp = textKey
        End Sub

        ''' <summary>
        ''' Edits list, whose items are T. settingsDir is the folder for Load and Save (may be
        ''' Nothing). The string and the three flags are accepted as the callers pass them.
        ''' </summary>
        Public Sub JFCollectionEditorInitialize(Of T)(ByVal list As List(Of T), ByVal fileExt As String, ByVal settingsDir As String, ByVal s As String, ByVal b1 As Boolean, ByVal b2 As Boolean, ByVal b3 As Boolean)
            ListSet(list, GetType(T), fileExt, settingsDir)
            Me.Text = GetType(T).Name
        End Sub

        ''' <summary>
        ''' The list given to the dialog, with the edits made in it.
        ''' </summary>
        Public Function ValueGet() As Object
            Return List_lp
        End Function

        Private Sub ListSet(ByVal list As IList, ByVal elementType As Type, ByVal fileExt As String, ByVal filesDir As String)
            List_lp = list
            ElementType_lp = elementType
            If Not String.IsNullOrEmpty(fileExt) Then FileExt_lp = fileExt
            FilesDir_lp = filesDir
            ListBoxFill(0)
        End Sub

        ' The T of the first List(Of T) among the type and its base types.
        Private Shared Function ListElementTypeGet(ByVal listType As Type) As Type
            Dim t As Type = listType
            While t IsNot Nothing
                If t.IsGenericType AndAlso t.GetGenericTypeDefinition Is GetType(List(Of )) Then
                    Return t.GetGenericArguments(0)
                End If
                t = t.BaseType
            End While
            Throw New ArgumentException("not a List(Of T): " & listType.FullName)
        End Function

        Private Sub ListBoxFill(ByVal selectIndex As Integer)
            ListBoxItems.Items.Clear()
            For Each item In List_lp
                ListBoxItems.Items.Add(item)
            Next
            If ListBoxItems.Items.Count = 0 Then
                PropertyGridItem.SelectedObject = Nothing
            Else
                ListBoxItems.SelectedIndex = Math.Max(0, Math.Min(selectIndex, ListBoxItems.Items.Count - 1))
            End If
            ButtonRemove.Enabled = ListBoxItems.Items.Count > 0
        End Sub

        Private Sub ListBoxItems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBoxItems.SelectedIndexChanged
            If ListBoxItems.SelectedIndex >= 0 Then
                PropertyGridItem.SelectedObject = List_lp(ListBoxItems.SelectedIndex)
            Else
                PropertyGridItem.SelectedObject = Nothing
            End If
        End Sub

        Private Sub PropertyGridItem_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PropertyGridItem.PropertyValueChanged
            Dim i As Integer = ListBoxItems.SelectedIndex
            If i < 0 Then Exit Sub
            ' Written back so that a boxed structure keeps its change; re-setting the entry also
            ' refreshes the shown text.
            List_lp(i) = PropertyGridItem.SelectedObject
            ListBoxItems.Items(i) = List_lp(i)
        End Sub

        Private Sub ButtonAdd_Click(sender As Object, e As EventArgs) Handles ButtonAdd.Click
            List_lp.Add(Activator.CreateInstance(ElementType_lp))
            ListBoxFill(List_lp.Count - 1)
        End Sub

        Private Sub ButtonRemove_Click(sender As Object, e As EventArgs) Handles ButtonRemove.Click
            Dim i As Integer = ListBoxItems.SelectedIndex
            If i < 0 Then Exit Sub
            List_lp.RemoveAt(i)
            ListBoxFill(i)
        End Sub

        Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
            Using dlg As New SaveFileDialog
                dlg.Filter = FileFilterGet()
                dlg.DefaultExt = FileExt_lp
                dlg.FileName = FileName_lp
                If Not String.IsNullOrEmpty(FilesDir_lp) Then dlg.InitialDirectory = FilesDir_lp
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                Try
                    ListSave(dlg.FileName)
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "Save", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Sub

        Private Sub ButtonLoad_Click(sender As Object, e As EventArgs) Handles ButtonLoad.Click
            Using dlg As New OpenFileDialog
                dlg.Filter = FileFilterGet()
                If Not String.IsNullOrEmpty(FilesDir_lp) Then dlg.InitialDirectory = FilesDir_lp
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                Try
                    ListLoad(dlg.FileName)
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "Load", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Sub

        Private Function FileFilterGet() As String
            Return String.Format("{0} (*{1})|*{1}|All files (*.*)|*.*", ElementType_lp.Name, FileExt_lp)
        End Function

        ' The file holds a List(Of T) written by XmlSerializer.
        Private Function ListSerializerGet() As Xml.Serialization.XmlSerializer
            Return New Xml.Serialization.XmlSerializer(GetType(List(Of )).MakeGenericType(ElementType_lp))
        End Function

        ''' <summary>
        ''' Writes the items as a List(Of T) to the XML file path.
        ''' </summary>
        Friend Sub ListSave(ByVal path As String)
            Dim plain As IList = CType(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(ElementType_lp)), IList)
            For Each item In List_lp
                plain.Add(item)
            Next
            Using sw As New IO.StreamWriter(path, False, System.Text.Encoding.UTF8)
                ListSerializerGet.Serialize(sw, plain)
            End Using
        End Sub

        ''' <summary>
        ''' Replaces the items with those of the XML file path; the edited list stays the same
        ''' instance.
        ''' </summary>
        Friend Sub ListLoad(ByVal path As String)
            Dim loaded As IList
            Using sr As New IO.StreamReader(path)
                loaded = CType(ListSerializerGet.Deserialize(sr), IList)
            End Using
            List_lp.Clear()
            For Each item In loaded
                List_lp.Add(item)
            Next
            ListBoxFill(0)
        End Sub

    End Class

End Namespace
