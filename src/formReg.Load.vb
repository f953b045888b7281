' Sets up the borderless configurator form and loads its starting data. btnMove drags the window
' and btnResize1 resizes it, sharing the offset and size fields between their mouse handlers. Load
' resets the form's state, applies language and user level, recolours the form for levels 11 to
' 15, shows or hides controls by level, picks the language icon, starts the asynchronous upload
' and, in release builds, fits the form to small screens. UploadAllDataSync builds a new MyMSR
' from xActivateFields and O, then loads the mechanical, hydraulic and parts data, returning False
' only when the MSR elements were not all calculated.
Partial Public Class formReg
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnPreviousConfig As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnRecover As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnExit As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents lblStateConfig As DrakeUI.Framework.DrakeUISymbolLabel
    Friend WithEvents labelDetailsQE As DrakeUI.Framework.DrakeUISymbolLabel
    Friend WithEvents labelElementsQE As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents btnUploadConfig As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnDownloadConfig As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents lineVertical As DrakeUI.Framework.DrakeWidth_W
    Friend WithEvents labelWarning As DrakeUI.Framework.DrakeUISymbolLabel
    Friend WithEvents labelBrand As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents checkBoxSauter As DrakeUI.Framework.DrakeUIAvatar
    Friend WithEvents checkBoxCarel As DrakeUI.Framework.DrakeUIAvatar
    Friend WithEvents btnSauter As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnCarel As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents lineQuestion As DrakeUI.Framework.DrakeWidth_W
    Friend WithEvents languageComboBox As MagicUI.MagicControl.MagicComboBox
    Friend WithEvents languageIcon As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents arrowD As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents arrowU As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents arrowL As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents arrowR As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents ctrlQ As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents ctrlS As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents keyE As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnPID As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents lblElementiInCampo As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents iSwitchEsclEleInCampo As SaaUI.SaaToggle

    ''' <summary>
    ''' Replaced with a new empty dictionary on each Load and handed to the MyMSR constructor in
    ''' UploadAllDataSync.
    ''' </summary>
    Public Property xActivateFields As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Rebuilt on every UploadAllDataSync call; its flags decide whether questions are replayed and
    ''' whether the first radio buttons get checked.
    ''' </summary>
    Public Property MSR As MyMSR
    ''' <summary>
    ''' riferimento a componente base AirCalc
    ''' </summary>
    Public Property O As airCalcMacroWrapper.CAclMkrHelper
    ''' <summary>
    ''' Cleared to False at every Load.
    ''' </summary>
    Public Property toRecalculate As Boolean

    ''' <summary>
    ''' Stores the cursor's offset from the form's top-left corner, e.g. cursor at (500,300) with
    ''' the form at (400,250) gives (100,50), then hands focus back to backPanel.
    ''' </summary>
    Private Sub btnMove_MouseDown(sender As Object, e As MouseEventArgs) Handles btnMove.MouseDown
        xpos1 = MousePosition.X - Me.Location.X
        ypos1 = MousePosition.Y - Me.Location.Y
        backPanel.Focus()
    End Sub

    Private Sub btnMove_MouseMove(sender As Object, e As MouseEventArgs) Handles btnMove.MouseMove

        ' Keeps the offset stored on MouseDown constant, so with offset (100,50) a cursor at
        ' (520,310) puts the form at (420,260).
        If e.Button = Windows.Forms.MouseButtons.Left Then
            newpoint = MousePosition
            newpoint.X -= xpos1
            newpoint.Y -= ypos1
            Me.Location = newpoint
        End If
        backPanel.Focus()
    End Sub

    Private Sub btnResize1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnResize1.MouseDown
        If (e.Button = System.Windows.Forms.MouseButtons.Left) Then
            GripDrag = True
            ' The starting size is read from Form.ActiveForm rather than Me.
            InitialSizeX = (Form.ActiveForm.Width)
            InitialSizeY = (Form.ActiveForm.Height)
            ' Cursor.Hide is counted by Windows, so it must be matched by the Cursor.Show in
            ' btnResize1_MouseUp.
            System.Windows.Forms.Cursor.Hide()
        End If
        backPanel.Focus()
    End Sub

    Private Sub btnResize1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnResize1.MouseMove
        If GripDrag Then
            ' New width is the old width plus the cursor's distance past the right edge, e.g. form
            ' at X 100, width 800, cursor at 950 gives 800 + (950 - 900) = 850.
            Me.Width = InitialSizeX + (System.Windows.Forms.Cursor.Position.X - (Me.Width + Me.Location.X))
            Me.Height = InitialSizeY + (System.Windows.Forms.Cursor.Position.Y - (Me.Height + Me.Location.Y))
            ' Storing the new size makes the next move relative to it, so each move applies only
            ' the cursor's newest overshoot.
            InitialSizeX = Me.Width
            InitialSizeY = Me.Height
            Me.Refresh()
        End If
        backPanel.Focus()
    End Sub

    Private Sub btnResize1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnResize1.MouseUp
        ' Always clears the drag, and shows the cursor again only when a drag had hidden it.
        If GripDrag Then
            System.Windows.Forms.Cursor.Show()
        End If
        GripDrag = False
        ' Restores the default pointer in every case, including a release with no drag.
        Me.Cursor = Cursors.Default
        backPanel.Focus()
    End Sub

    Public Sub formReg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        toRecalculate = False
        forceNewRG = False
        lastIndexQ = 0
        Me.FormBorderStyle = FormBorderStyle.None
        savedSelection = True

        'cose da cambiare per livello utente
        SetLanguageAir()
        ' Both calls must run before the Select blocks below, which branch on userLevel and
        ' idLanguage.
        SetUserLevel()

        treeV.LineColor = Color.Lime

        ' Only levels 11 to 15 get the green theme; every other level keeps its existing colours.
        Select Case userLevel
            Case 11 To 15

                'GO GREEN
                Me.BackColor = Color.Green

                lineHorizantal.BackColor = Color.Green
                lineVertical.BackColor = Color.Green

                radioBtn0.UnCheckedColor = Color.Green
                radioBtn1.UnCheckedColor = Color.Green
                RadioBtn2.UnCheckedColor = Color.Green
                radioBtn3.UnCheckedColor = Color.Green
                radioBtn4.UnCheckedColor = Color.Green
                radioBtn5.UnCheckedColor = Color.Green
                radioBtn6.UnCheckedColor = Color.Green
                radioBtn7.UnCheckedColor = Color.Green

                radioBtn0.CheckedColor = Color.LightGreen
                radioBtn1.CheckedColor = Color.LightGreen
                RadioBtn2.CheckedColor = Color.LightGreen
                radioBtn3.CheckedColor = Color.LightGreen
                radioBtn4.CheckedColor = Color.LightGreen
                radioBtn5.CheckedColor = Color.LightGreen
                radioBtn6.CheckedColor = Color.LightGreen
                radioBtn7.CheckedColor = Color.LightGreen

                btnMove.ForeHoverColor = Color.Green
                btnPrevious.RectColor = Color.Green
                btnPrevious.ForeHoverColor = Color.LightGreen

                btnForward.RectColor = Color.Green
                btnForward.ForeHoverColor = Color.LightGreen

                btnQePrice.ForeHoverColor = Color.LightGreen

                btnDownloadConfig.ForeHoverColor = Color.LightGreen
                btnUploadConfig.ForeHoverColor = Color.LightGreen
                btnReset.ForeHoverColor = Color.LightGreen
                btnPreviousConfig.ForeHoverColor = Color.LightGreen
                btnRecover.ForeHoverColor = Color.LightGreen
                btnResize1.ForeHoverColor = Color.LightGreen

                iSwitchManPrice.Colors.OnBackColor = Color.LightGreen

                ' Image.FromFile reads this absolute path at load time and throws if the file is
                ' missing.
                lineQuestion.BackgroundImage = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\line2.png")
                languageComboBox.ForeColor = Color.LightGreen
                languageComboBox.IconColor = Color.LightGreen
                languageComboBox.ListTextColor = Color.LightGreen

                Me.Refresh()
        End Select

        ' Levels 0, 1, 2 and 11 may take the language from the stored MSR id, which is one higher
        ' than idLanguage, e.g. id 2 gives 1; level 6 and levels outside 0 to 15 match no case, so
        ' all controls stay visible and forceNewRG stays False.
        Select Case userLevel
            Case 0, 1
                ' The key must contain "RG " and the id must not be "0"; And evaluates both
                ' GetValue calls even when the first test fails.
                If O.GetValue("GD.MSR.id").ToString.Trim <> "0" And O.GetValue("GD.MSR.key").Contains("RG ") Then
                    idLanguage = O.GetValue("GD.MSR.id") - 1
                End If
                If userLevel = 0 Then
                    iSwitchEsclEleInCampo.Visible = True
                    lblElementiInCampo.Visible = True
                End If
            Case 2, 11
                btnCompare.Visible = False
                If O.GetValue("GD.MSR.id").ToString.Trim <> "0" And O.GetValue("GD.MSR.key").Contains("RG ") Then
                    idLanguage = O.GetValue("GD.MSR.id") - 1
                End If
            ' These levels lose the config, pricing and language controls and set forceNewRG to
            ' True.
            Case 3, 4, 5, 7, 8, 9, 10, 12, 13, 14, 15
                btnRecover.Visible = False
                btnCompare.Visible = False
                btnQeStamp.Visible = False
                btnQePrice.Visible = False
                btnDownloadConfig.Visible = False
                btnUploadConfig.Visible = False
                languageComboBox.Visible = False
                languageIcon.Visible = False
                forceNewRG = True
        End Select

        ' The PID button shows only for levels 0 and 1.
        If userLevel = 0 Or userLevel = 1 Then
            btnPID.Visible = True
        Else
            btnPID.Visible = False
        End If

        ' Runs after idLanguage may have been changed above, so button captions follow the stored
        ' language.
        ChangeButtonsLang()

        ' Must be created before any upload builds MyMSR from it.
        xActivateFields = New Dictionary(Of String, Boolean)
        indiceQ = 0
        uploadAllData = False
        labelQ.Visible = True
        radioBtn0.Visible = True
        radioBtn1.Visible = True
        glow0.Visible = False
        glow1.Visible = False
        glow2.Visible = False
        glow3.Visible = False
        glow4.Visible = False
        glow5.Visible = False
        labelError0.Visible = False
        labelError1.Visible = False
        labelError2.Visible = False
        labelError3.Visible = False
        labelError4.Visible = False
        labelError5.Visible = False

        lblQePrice.Visible = False
        lblManPrice.Visible = False
        iSwitchManPrice.Visible = False
        iSwitchManPrice.Checked = False
        txtBoxManPrice.Visible = False
        labelDetailsQE.Visible = False
        labelElementsQE.Visible = False

        labelWarning.Visible = False

        ' An idLanguage outside these three cases leaves the icon and combo text unchanged.
        Select Case idLanguage
            Case LanguageSelection.Italiano
                languageIcon.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\iconItalian.png")
                languageComboBox.Texts = "Italian"
                Me.Refresh()
            Case LanguageSelection.English
                languageIcon.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\iconEnglish.png")
                languageComboBox.Texts = "English"
                Me.Refresh()
            Case LanguageSelection.French
                languageIcon.Image = Image.FromFile("C:\configurator\aircalc2\DAT10041\RES\MSR\iconFrance.png")
                languageComboBox.Texts = "French"
                Me.Refresh()
        End Select

        ' The tree is expanded straight after the upload starts.
        UploadAllDataAsync()
        treeV.ExpandAll()
#If DEBUG Then
#Else
        ' Release builds only: a screen narrower than 1920 or shorter than 1080 makes the form
        ' fill it from the origin, 50 pixels shorter, e.g. 1366x768 gives 1366x718.
        If My.Computer.Screen.Bounds.Width < 1920 Or My.Computer.Screen.Bounds.Height < 1080 Then

            Me.Location = New Point(0, 0)
            Me.Width = My.Computer.Screen.Bounds.Width
            Me.Height = My.Computer.Screen.Bounds.Height - 50
            Me.Refresh()

        End If

#End If

        ' Leaves focus on backPanel, as every handler here does.
        backPanel.Focus()
    End Sub

    'called also in formRegSave
    Public Function UploadAllDataSync() As Boolean

        ' Nothing below sets this to False, so the only False result is the early return.
        Dim result As Boolean = True

        'caricamento dell'MSR
        MSR = New MyMSR(xActivateFields, O)
        ' Runs before the calculation check, so mechanical data loads even when the method then
        ' returns False.
        UploadMechanicCO()
        ' The early return skips hydraulics and parts and leaves uploadAllData unchanged.
        If MSR.AllUtaElementsCalculated = False Then
            'il caricamenot dell'mosr non è andato a buon fine
            Return False
        End If

        ' Cleared before previously saved answers are replayed below.
        MSR.changeAnswerDefault = False

        If MSR.PreviousSelection Then

            ' Replays every question from 0 to CountQuestion - 1; with zero questions the loop
            ' does not run.
            For index As Integer = 0 To MSR.CountQuestion - 1

                MSR.ManualCheckQuestions(index)

            Next
        Else

        End If

        ' radioBtn0 is always checked first, and radioBtn1 wins only when the third character of
        ' the stored cfg is "1", e.g. "AB1".
        If MSR.ready Then
            uploadAllData = True
            radioBtn0.Checked = True
            If O.GetValue("GD.MSR.cfg") <> "" Then
                ' Substring(2, 1) needs a cfg of at least three characters, or it throws.
                Dim l As String = O.GetValue("GD.MSR.cfg").substring(2, 1)
                If l = "1" Then
                    radioBtn1.Checked = True
                End If
            End If

        End If
        ' Any value other than "1" leaves escludiElementiInCampo as MyMSR set it.
        If O.GetValue("GD.MSR.FAB.namea") = "1" Then
            MSR.escludiElementiInCampo = True
        End If

        'Upload idraulico
        UploadIdraulicsSync()

        'carica parts
        UploadAllPartsSync()

        ' Always True at this point.
        Return result
    End Function
End Class
