Partial Class formReg
    Inherits System.Windows.Forms.Form

    Friend WithEvents labelQ As Label
    Friend WithEvents glow1 As SaaUI.SaaGlowing
    Friend WithEvents labelError1 As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents labelError0 As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents glow2 As SaaUI.SaaGlowing
    Friend WithEvents glow0 As SaaUI.SaaGlowing
    Friend WithEvents labelError2 As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents labelGestErrori As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents glow3 As SaaUI.SaaGlowing
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents labelError3 As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents radioBtn0 As MagicUI.MagicControl.MagicRadioButton
    Friend WithEvents radioBtn1 As MagicUI.MagicControl.MagicRadioButton
    Friend WithEvents RadioBtn2 As MagicUI.MagicControl.MagicRadioButton
    Friend WithEvents radioBtn3 As MagicUI.MagicControl.MagicRadioButton
    Friend WithEvents radioBtn4 As MagicUI.MagicControl.MagicRadioButton
    Friend WithEvents radioBtn5 As MagicUI.MagicControl.MagicRadioButton
    Friend WithEvents radioBtn6 As MagicUI.MagicControl.MagicRadioButton
    Friend WithEvents treeV As TreeView
    Friend WithEvents backPanel As Panel
    Friend WithEvents btnMove As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents radioBtn7 As MagicUI.MagicControl.MagicRadioButton
    Friend WithEvents btnResize1 As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents lineHorizantal As DrakeUI.Framework.DrakeWidth_W
    Friend WithEvents loadingBar As DrakeUI.Framework.DrakeUILoadingBar
    Friend WithEvents labelError5 As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents labelError4 As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents glow5 As SaaUI.SaaGlowing
    Friend WithEvents glow4 As SaaUI.SaaGlowing
    Friend WithEvents btnQePrice As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents lblManPrice As DrakeUI.Framework.DrakeUILabel
    Friend WithEvents iSwitchManPrice As SaaUI.SaaToggle
    Friend WithEvents lblQePrice As DrakeUI.Framework.DrakeUISymbolLabel
    Friend WithEvents txtBoxManPrice As DrakeUI.Framework.DrakeUITextBox
    Friend WithEvents lblEuroTxtBox As Label
    Friend WithEvents btnForward As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnPrevious As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnSave As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnCompare As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnQeStamp As DrakeUI.Framework.DrakeUIButtonIcon
    Friend WithEvents btnReset As DrakeUI.Framework.DrakeUIButtonIcon
End Class
