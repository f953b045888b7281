' Stand-in for the host's AclMkrTools library: its selection dialog CSelectorEx, which asks the
' user for a few values (numbers, or a choice from a list) and gives them back as one text.
' The text holds one "key;value" part per item, the parts joined by "§"; a stored text of that
' form preselects the values, and Cancel gives "".

Namespace AclMkrTools

    Public Class CSelectorEx
        Private Class CItem
            Public Key, Caption, Kind, Value As String
            ''' <summary>LBX items: the choices "value;text", in order.</summary>
            Public Choices As New List(Of String())
        End Class

        Private ReadOnly mItems As New List(Of CItem)

        ''' <summary>
        ''' Adds a row: sKind "NUM" is a number typed in, "LBX" a choice from sList
        ''' ("value;text|value;text..."); sDefault is the value shown first.
        ''' </summary>
        Public Sub AddItem(ByVal sKey As String, ByVal sCaption As String, ByVal sKind As String, ByVal sDefault As String, ByVal sList As String)
            Dim oItem As New CItem With {.Key = sKey, .Caption = sCaption, .Kind = UCase(sKind), .Value = sDefault}
            For Each sChoice As String In Split(If(sList, ""), "|")
                If sChoice.Trim <> "" Then oItem.Choices.Add(Split(sChoice, ";", 2))
            Next
            mItems.Add(oItem)
        End Sub

        ''' <summary>Shows the dialog and gives the values chosen, or "" when the user cancels.</summary>
        Public Function SelectData(ByVal oHost As Object, ByVal sTitle As String, Optional ByVal sStored As String = "") As String
            For Each sPart As String In Split(If(sStored, ""), "§")
                Dim aKV() As String = Split(sPart, ";", 2)
                Dim oItem As CItem = mItems.FirstOrDefault(Function(i) aKV.Length = 2 AndAlso String.Equals(i.Key, aKV(0).Trim, StringComparison.OrdinalIgnoreCase))
                If oItem IsNot Nothing Then oItem.Value = aKV(1).Trim
            Next

            Using oForm As New Form With {.Text = sTitle, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen,
                                          .MinimizeBox = False, .MaximizeBox = False, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Name = "CSelectorEx"}
                Dim oGrid As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
                Dim aEdits As New List(Of Control)
                For Each oItem As CItem In mItems
                    oGrid.Controls.Add(New Label With {.Text = oItem.Caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
                    Dim oEdit As Control
                    If oItem.Kind = "LBX" Then
                        Dim oCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 200, .Name = oItem.Key}
                        oCombo.Items.AddRange(oItem.Choices.Select(Function(c) c(c.Length - 1)).ToArray)
                        oCombo.SelectedIndex = Math.Max(0, oItem.Choices.FindIndex(Function(c) c(0) = oItem.Value))
                        oEdit = oCombo
                    Else
                        oEdit = New TextBox With {.Text = oItem.Value, .Width = 200, .Name = oItem.Key}
                    End If
                    oGrid.Controls.Add(oEdit)
                    aEdits.Add(oEdit)
                Next
                Dim oOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
                Dim oCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
                Dim oButtons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Fill}
                oButtons.Controls.AddRange({oCancel, oOk})
                oGrid.Controls.Add(oButtons)
                oGrid.SetColumnSpan(oButtons, 2)
                oForm.Controls.Add(oGrid)
                oForm.AcceptButton = oOk
                oForm.CancelButton = oCancel
                ' A number that isn't one keeps the dialog open.
                AddHandler oForm.FormClosing, Sub(s, e)
                                                  If oForm.DialogResult <> DialogResult.OK Then Return
                                                  For i As Integer = 0 To mItems.Count - 1
                                                      If mItems(i).Kind = "NUM" AndAlso Not IsNumeric(aEdits(i).Text) Then e.Cancel = True : aEdits(i).Focus() : Return
                                                  Next
                                              End Sub
                If oForm.ShowDialog() <> DialogResult.OK Then Return ""
                For i As Integer = 0 To mItems.Count - 1
                    If TypeOf aEdits(i) Is ComboBox Then
                        Dim iSel As Integer = CType(aEdits(i), ComboBox).SelectedIndex
                        mItems(i).Value = If(iSel < 0, "", mItems(i).Choices(iSel)(0))
                    Else
                        mItems(i).Value = aEdits(i).Text.Trim
                    End If
                Next
            End Using
            Return String.Join("§", mItems.Select(Function(i) i.Key & ";" & i.Value))
        End Function
    End Class
End Namespace
