Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports AddinExpress.MSO

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Module Content: Do not modify in code view"

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
        Me.cmbZalvaRa = New AddinExpress.MSO.ADXCommandBar(Me.components)
        Me.cmbtnZalvaRa = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.SmallIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.cmbtnRepeatLastQuery = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnAccount = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnSettings = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnHelpFile = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnQuickStartGuide = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnWebsite = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarPopup5 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.cmbtnJALRARENZipCode = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENFindZip = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENDistance = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENRadius = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENRouteMP = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENLocateMP = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENDistance2WP = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENClosestZip = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENZipList = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENLocateBing = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENRouteBing = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENLocateMaptitude = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENRouteMaptitude = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENLocateHere = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENRouteHere = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarPopup7 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.cmbtnJALRARENGeoDataUsage = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENZip4 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarPopup6 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.cmbtnJALRARENAreaCode = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENState = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENCounty = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENCity = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENCensus2020 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENCensus2010 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENCensus = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENCensus2 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCDXCBSA = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCDXACSCBSA = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCDXACSCounty = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCDXACSPlace = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCDXACSState = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCDXACSZCTA = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENTract = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.adxExcelEvents = New AddinExpress.MSO.ADXExcelAppEvents(Me.components)
        Me.ctmZalvaRa = New AddinExpress.MSO.ADXContextMenu(Me.components)
        Me.AdxCommandBarPopup1 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.AdxCommandBarButton1 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton2 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton3 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton4 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton5 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton6 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton7 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton8 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton9 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton10 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton11 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarPopup2 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.LargeIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.rbtZalvaRa = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.AdxRibbonGroup1 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.rbtnZalvaRa = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnRepeatLastQuery = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnAccount = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnSettings = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnHelpFile = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnQuickStartGuide = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnWebsite = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenu1 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.rbtnJALRARENZipCode = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENFindZip = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENDistance = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENRadius = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENRouteMP = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENLocateMP = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENDistance2WP = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENClosestZip = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENZipList = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENLocateBing = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENRouteBing = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENLocateMaptitude = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENRouteMaptitude = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENLocateHere = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENRouteHere = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenu3 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.rbtnJALRARENGeoDataUsage = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENZip4 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenu2 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.rbtnJALRARENAreaCode = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENState = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENCounty = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENCity = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENCensus2020 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENCensus2010 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENCensus = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENCensus2 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnCDXCBSA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnCDXACSCBSA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnCDXACSCounty = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnCDXACSPlace = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnCDXACSState = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnCDXACSZCTA = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENTract = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.ZipStreamContextMenu1 = New AddinExpress.MSO.ADXContextMenu(Me.components)
        Me.AdxCommandBarPopup3 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.cellRepeatLastQuery = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnZipCode = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnFindZip = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnDistance = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnRadius = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnRouteMP = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnLocateMP = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnDistance2WP = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnClosestZip = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnZipList = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnLocateBing = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnRouteBing = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnLocateMaptitude = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnRouteMaptitude = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnLocateHere = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnRouteHere = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarPopup8 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.cmbtnJALRARENGeoDataUsage1 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnZip4 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarPopup4 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.cmbtnAreaCode = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnStateData = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCountyData = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCity = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCensus2020 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCensus2010 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCensus = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCensus2 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnCBSA = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnACSCBSA = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnACSCounty = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnACSPlace = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnACSState = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnACSZCTA = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnTract = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxRibbonButton1 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENLocateGoogle = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnJALRARENRouteGoogle = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.cmbtnJALRARENLocateGoogle = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnJALRARENRouteGoogle = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnLocateGoogle = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.cmbtnRouteGoogle = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        '
        'cmbZalvaRa
        '
        Me.cmbZalvaRa.CommandBarName = "cmbZalvaRa"
        Me.cmbZalvaRa.CommandBarTag = "397fa024-b20a-4d36-a2c7-05edea3fdd61"
        Me.cmbZalvaRa.Controls.Add(Me.cmbtnZalvaRa)
        Me.cmbZalvaRa.Controls.Add(Me.cmbtnRepeatLastQuery)
        Me.cmbZalvaRa.Controls.Add(Me.cmbtnAccount)
        Me.cmbZalvaRa.Controls.Add(Me.cmbtnSettings)
        Me.cmbZalvaRa.Controls.Add(Me.cmbtnHelpFile)
        Me.cmbZalvaRa.Controls.Add(Me.cmbtnQuickStartGuide)
        Me.cmbZalvaRa.Controls.Add(Me.cmbtnWebsite)
        Me.cmbZalvaRa.Controls.Add(Me.AdxCommandBarPopup5)
        Me.cmbZalvaRa.UpdateCounter = 13
        '
        'cmbtnZalvaRa
        '
        Me.cmbtnZalvaRa.Caption = "ZalvaRa"
        Me.cmbtnZalvaRa.ControlTag = "700ba321-b7f7-4399-a87b-5c0775c83df7"
        Me.cmbtnZalvaRa.Image = 0
        Me.cmbtnZalvaRa.ImageList = Me.SmallIcons
        Me.cmbtnZalvaRa.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnZalvaRa.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
        Me.cmbtnZalvaRa.UpdateCounter = 16
        '
        'SmallIcons
        '
        Me.SmallIcons.ImageStream = CType(resources.GetObject("SmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallIcons.Images.SetKeyName(0, "JALRARENStreamer.png")
        Me.SmallIcons.Images.SetKeyName(1, "Repeat.png")
        Me.SmallIcons.Images.SetKeyName(2, "Account.png")
        Me.SmallIcons.Images.SetKeyName(3, "Settings.png")
        Me.SmallIcons.Images.SetKeyName(4, "Help.png")
        Me.SmallIcons.Images.SetKeyName(5, "QuickStart.png")
        Me.SmallIcons.Images.SetKeyName(6, "Website.png")
        '
        'cmbtnRepeatLastQuery
        '
        Me.cmbtnRepeatLastQuery.Caption = "Repeat Last Query"
        Me.cmbtnRepeatLastQuery.ControlTag = "9873d987-d0fb-4d76-b7d6-69560df9bd8d"
        Me.cmbtnRepeatLastQuery.Image = 1
        Me.cmbtnRepeatLastQuery.ImageList = Me.SmallIcons
        Me.cmbtnRepeatLastQuery.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnRepeatLastQuery.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
        Me.cmbtnRepeatLastQuery.UpdateCounter = 15
        '
        'cmbtnAccount
        '
        Me.cmbtnAccount.Caption = "Account"
        Me.cmbtnAccount.ControlTag = "a465da79-1c74-4b57-bdae-953d00d099ba"
        Me.cmbtnAccount.Image = 2
        Me.cmbtnAccount.ImageList = Me.SmallIcons
        Me.cmbtnAccount.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnAccount.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
        Me.cmbtnAccount.UpdateCounter = 16
        '
        'cmbtnSettings
        '
        Me.cmbtnSettings.Caption = "Settings"
        Me.cmbtnSettings.ControlTag = "05da9f15-dcb6-4b0e-90c7-234a489c9600"
        Me.cmbtnSettings.Image = 3
        Me.cmbtnSettings.ImageList = Me.SmallIcons
        Me.cmbtnSettings.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnSettings.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
        Me.cmbtnSettings.UpdateCounter = 16
        '
        'cmbtnHelpFile
        '
        Me.cmbtnHelpFile.Caption = "Help File"
        Me.cmbtnHelpFile.ControlTag = "de35f18f-a2e2-494c-937b-1e7e79197f46"
        Me.cmbtnHelpFile.Image = 4
        Me.cmbtnHelpFile.ImageList = Me.SmallIcons
        Me.cmbtnHelpFile.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnHelpFile.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
        Me.cmbtnHelpFile.UpdateCounter = 16
        '
        'cmbtnQuickStartGuide
        '
        Me.cmbtnQuickStartGuide.Caption = "Quick Start Guide"
        Me.cmbtnQuickStartGuide.ControlTag = "a5a78c21-20c2-4c7d-8f52-3d471f56ec1b"
        Me.cmbtnQuickStartGuide.Image = 5
        Me.cmbtnQuickStartGuide.ImageList = Me.SmallIcons
        Me.cmbtnQuickStartGuide.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnQuickStartGuide.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
        Me.cmbtnQuickStartGuide.UpdateCounter = 8
        '
        'cmbtnWebsite
        '
        Me.cmbtnWebsite.Caption = "Website"
        Me.cmbtnWebsite.ControlTag = "bb859249-3176-49cf-b374-f20b51db5812"
        Me.cmbtnWebsite.Image = 6
        Me.cmbtnWebsite.ImageList = Me.SmallIcons
        Me.cmbtnWebsite.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnWebsite.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
        Me.cmbtnWebsite.UpdateCounter = 16
        '
        'AdxCommandBarPopup5
        '
        Me.AdxCommandBarPopup5.Caption = "Formulas"
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENZipCode)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENFindZip)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENDistance)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENRadius)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENRouteMP)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENLocateMP)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENDistance2WP)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENClosestZip)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENZipList)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENLocateBing)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENRouteBing)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENLocateMaptitude)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENRouteMaptitude)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENLocateHere)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENRouteHere)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENLocateGoogle)
        Me.AdxCommandBarPopup5.Controls.Add(Me.cmbtnJALRARENRouteGoogle)
        Me.AdxCommandBarPopup5.Controls.Add(Me.AdxCommandBarPopup7)
        Me.AdxCommandBarPopup5.Controls.Add(Me.AdxCommandBarPopup6)
        Me.AdxCommandBarPopup5.ControlTag = "b36aff76-201f-4fc4-92c7-6d4b070ce440"
        Me.AdxCommandBarPopup5.UpdateCounter = 1
        '
        'cmbtnJALRARENZipCode
        '
        Me.cmbtnJALRARENZipCode.Caption = "Insert JALRARENZipCode Data"
        Me.cmbtnJALRARENZipCode.ControlTag = "bce4a847-91d3-4ef9-a56a-135bd0ca1d33"
        Me.cmbtnJALRARENZipCode.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENZipCode.UpdateCounter = 2
        '
        'cmbtnJALRARENFindZip
        '
        Me.cmbtnJALRARENFindZip.Caption = "Insert JALRARENFindZip Function"
        Me.cmbtnJALRARENFindZip.ControlTag = "5143d05f-1568-48e4-8ab0-35d71d315396"
        Me.cmbtnJALRARENFindZip.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENFindZip.UpdateCounter = 2
        '
        'cmbtnJALRARENDistance
        '
        Me.cmbtnJALRARENDistance.Caption = "Insert JALRARENDistance Function"
        Me.cmbtnJALRARENDistance.ControlTag = "c0119926-1012-4045-a32d-6bcf26d3a875"
        Me.cmbtnJALRARENDistance.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENDistance.UpdateCounter = 2
        '
        'cmbtnJALRARENRadius
        '
        Me.cmbtnJALRARENRadius.Caption = "Insert JALRARENRadius Function"
        Me.cmbtnJALRARENRadius.ControlTag = "e08bad88-9322-4e90-a8cf-13bb5add9912"
        Me.cmbtnJALRARENRadius.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENRadius.UpdateCounter = 2
        '
        'cmbtnJALRARENRouteMP
        '
        Me.cmbtnJALRARENRouteMP.Caption = "Insert JALRARENRouteMP Function"
        Me.cmbtnJALRARENRouteMP.ControlTag = "46a8dedf-857e-474a-89fe-561ee626a85a"
        Me.cmbtnJALRARENRouteMP.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENRouteMP.UpdateCounter = 2
        '
        'cmbtnJALRARENLocateMP
        '
        Me.cmbtnJALRARENLocateMP.Caption = "Insert JALRARENLocateMP Function"
        Me.cmbtnJALRARENLocateMP.ControlTag = "89e3decf-83d8-425e-b2df-3c7b0e572182"
        Me.cmbtnJALRARENLocateMP.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENLocateMP.UpdateCounter = 2
        '
        'cmbtnJALRARENDistance2WP
        '
        Me.cmbtnJALRARENDistance2WP.Caption = "Insert JALRARENDistance2WP Function"
        Me.cmbtnJALRARENDistance2WP.ControlTag = "baeff311-ca38-49cf-b7c8-b9e9b9e84eca"
        Me.cmbtnJALRARENDistance2WP.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENDistance2WP.UpdateCounter = 2
        '
        'cmbtnJALRARENClosestZip
        '
        Me.cmbtnJALRARENClosestZip.Caption = "Insert JALRARENClosestZip Function"
        Me.cmbtnJALRARENClosestZip.ControlTag = "df93b6b6-23c9-4827-9fb4-c1674521089b"
        Me.cmbtnJALRARENClosestZip.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENClosestZip.UpdateCounter = 2
        '
        'cmbtnJALRARENZipList
        '
        Me.cmbtnJALRARENZipList.Caption = "Insert JALRARENZipList Function"
        Me.cmbtnJALRARENZipList.ControlTag = "a4f1ee16-1da8-4afc-9634-b3ff82c92642"
        Me.cmbtnJALRARENZipList.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENZipList.UpdateCounter = 2
        '
        'cmbtnJALRARENLocateBing
        '
        Me.cmbtnJALRARENLocateBing.Caption = "Insert JALRARENLocateBing Function"
        Me.cmbtnJALRARENLocateBing.ControlTag = "b76b19f4-6f4d-4f3d-9011-fd6be06222cd"
        Me.cmbtnJALRARENLocateBing.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENLocateBing.UpdateCounter = 4
        '
        'cmbtnJALRARENRouteBing
        '
        Me.cmbtnJALRARENRouteBing.Caption = "Insert JALRARENRouteBing Function"
        Me.cmbtnJALRARENRouteBing.ControlTag = "a499d46c-c561-4b9b-84ba-033b694e47c6"
        Me.cmbtnJALRARENRouteBing.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENRouteBing.UpdateCounter = 2
        '
        'cmbtnJALRARENLocateMaptitude
        '
        Me.cmbtnJALRARENLocateMaptitude.Caption = "Insert JALRARENLocateMaptitude Function"
        Me.cmbtnJALRARENLocateMaptitude.ControlTag = "bfefeb39-14d1-4f37-8064-d3b6c5f8cbe1"
        Me.cmbtnJALRARENLocateMaptitude.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENLocateMaptitude.UpdateCounter = 2
        '
        'cmbtnJALRARENRouteMaptitude
        '
        Me.cmbtnJALRARENRouteMaptitude.Caption = "Insert JALRARENRouteMaptitude Function"
        Me.cmbtnJALRARENRouteMaptitude.ControlTag = "cdbec0e8-eb0f-48ab-b152-afad2a2cc54e"
        Me.cmbtnJALRARENRouteMaptitude.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENRouteMaptitude.UpdateCounter = 4
        '
        'cmbtnJALRARENLocateHere
        '
        Me.cmbtnJALRARENLocateHere.Caption = "Insert JALRARENLocateHere Function"
        Me.cmbtnJALRARENLocateHere.ControlTag = "0d14a83a-c325-460f-843e-0f7cb0b31190"
        Me.cmbtnJALRARENLocateHere.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENLocateHere.UpdateCounter = 6
        '
        'cmbtnJALRARENRouteHere
        '
        Me.cmbtnJALRARENRouteHere.Caption = "Insert JALRARENRouteHere Function"
        Me.cmbtnJALRARENRouteHere.ControlTag = "723e6bb6-18b8-49ec-a24e-1e994340628f"
        Me.cmbtnJALRARENRouteHere.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENRouteHere.UpdateCounter = 4
        '
        'AdxCommandBarPopup7
        '
        Me.AdxCommandBarPopup7.Caption = "JALRARENGeoData Functions"
        Me.AdxCommandBarPopup7.Controls.Add(Me.cmbtnJALRARENGeoDataUsage)
        Me.AdxCommandBarPopup7.Controls.Add(Me.cmbtnJALRARENZip4)
        Me.AdxCommandBarPopup7.ControlTag = "5c4a1b08-f96f-4cce-b7fb-6921afd87703"
        Me.AdxCommandBarPopup7.UpdateCounter = 1
        '
        'cmbtnJALRARENGeoDataUsage
        '
        Me.cmbtnJALRARENGeoDataUsage.Caption = "Token Usage"
        Me.cmbtnJALRARENGeoDataUsage.ControlTag = "a3e3f4e2-0442-48ab-8a54-2d3129643073"
        Me.cmbtnJALRARENGeoDataUsage.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENGeoDataUsage.UpdateCounter = 4
        '
        'cmbtnJALRARENZip4
        '
        Me.cmbtnJALRARENZip4.Caption = "Insert JALRARENZip4 Function"
        Me.cmbtnJALRARENZip4.ControlTag = "0e65000d-599a-4a42-9160-afec1e37e9cd"
        Me.cmbtnJALRARENZip4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENZip4.UpdateCounter = 4
        '
        'AdxCommandBarPopup6
        '
        Me.AdxCommandBarPopup6.Caption = "Additional Data Feeds"
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnJALRARENAreaCode)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnJALRARENState)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnJALRARENCounty)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnJALRARENCity)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnJALRARENCensus2020)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnJALRARENCensus2010)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnJALRARENCensus)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnJALRARENCensus2)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnCDXCBSA)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnCDXACSCBSA)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnCDXACSCounty)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnCDXACSPlace)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnCDXACSState)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnCDXACSZCTA)
        Me.AdxCommandBarPopup6.Controls.Add(Me.cmbtnJALRARENTract)
        Me.AdxCommandBarPopup6.ControlTag = "8f1f59e1-8329-4a0c-ba9e-9131cacf9704"
        Me.AdxCommandBarPopup6.UpdateCounter = 1
        '
        'cmbtnJALRARENAreaCode
        '
        Me.cmbtnJALRARENAreaCode.Caption = "Insert JALRARENAreaCode Data"
        Me.cmbtnJALRARENAreaCode.ControlTag = "ac0182a0-cb7c-4f3c-8ff3-9190ae0b37d3"
        Me.cmbtnJALRARENAreaCode.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENAreaCode.UpdateCounter = 3
        '
        'cmbtnJALRARENState
        '
        Me.cmbtnJALRARENState.Caption = "Insert JALRARENState Data"
        Me.cmbtnJALRARENState.ControlTag = "582109b7-23be-4f7a-af66-b325a2953dd7"
        Me.cmbtnJALRARENState.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENState.UpdateCounter = 2
        '
        'cmbtnJALRARENCounty
        '
        Me.cmbtnJALRARENCounty.Caption = "Insert JALRARENCounty Data"
        Me.cmbtnJALRARENCounty.ControlTag = "2723f592-65a3-41f3-8ef7-6f0d1a44b423"
        Me.cmbtnJALRARENCounty.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENCounty.UpdateCounter = 2
        '
        'cmbtnJALRARENCity
        '
        Me.cmbtnJALRARENCity.Caption = "Insert JALRARENCityData"
        Me.cmbtnJALRARENCity.ControlTag = "efac2191-213a-4c46-9fe4-bf650e42eb47"
        Me.cmbtnJALRARENCity.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENCity.UpdateCounter = 2
        '
        'cmbtnJALRARENCensus2020
        '
        Me.cmbtnJALRARENCensus2020.Caption = "Insert JALRARENCensus2020 Data"
        Me.cmbtnJALRARENCensus2020.ControlTag = "5d3c0d75-853c-4b99-a7d8-9dcecf039427"
        Me.cmbtnJALRARENCensus2020.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENCensus2020.UpdateCounter = 1
        '
        'cmbtnJALRARENCensus2010
        '
        Me.cmbtnJALRARENCensus2010.Caption = "Insert JALRARENCensus2010 Data"
        Me.cmbtnJALRARENCensus2010.ControlTag = "99a45876-1b8c-4049-81ec-98960192c1f0"
        Me.cmbtnJALRARENCensus2010.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENCensus2010.UpdateCounter = 2
        '
        'cmbtnJALRARENCensus
        '
        Me.cmbtnJALRARENCensus.Caption = "Insert JALRARENCensus (2000) Data"
        Me.cmbtnJALRARENCensus.ControlTag = "a5f4a58c-4328-4610-b567-a7c49787d0c3"
        Me.cmbtnJALRARENCensus.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENCensus.UpdateCounter = 2
        '
        'cmbtnJALRARENCensus2
        '
        Me.cmbtnJALRARENCensus2.Caption = "Insert JALRARENCensus2 (2000) Data"
        Me.cmbtnJALRARENCensus2.ControlTag = "03eb0d43-a9a4-4309-a9ad-f319abd0f507"
        Me.cmbtnJALRARENCensus2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENCensus2.UpdateCounter = 2
        '
        'cmbtnCDXCBSA
        '
        Me.cmbtnCDXCBSA.Caption = "Insert CDXCBSA Data"
        Me.cmbtnCDXCBSA.ControlTag = "de23a481-cb7a-45d6-a955-2301bc68c2ed"
        Me.cmbtnCDXCBSA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCDXCBSA.UpdateCounter = 2
        '
        'cmbtnCDXACSCBSA
        '
        Me.cmbtnCDXACSCBSA.Caption = "Insert CDXACSCBSA Data"
        Me.cmbtnCDXACSCBSA.ControlTag = "c4f60b1c-5892-458f-86c4-e574c89638f0"
        Me.cmbtnCDXACSCBSA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCDXACSCBSA.UpdateCounter = 4
        '
        'cmbtnCDXACSCounty
        '
        Me.cmbtnCDXACSCounty.Caption = "Insert CDXACSCounty Data"
        Me.cmbtnCDXACSCounty.ControlTag = "f817cfaa-979a-4c86-b2de-d2629e2e60a5"
        Me.cmbtnCDXACSCounty.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCDXACSCounty.UpdateCounter = 2
        '
        'cmbtnCDXACSPlace
        '
        Me.cmbtnCDXACSPlace.Caption = "Insert CDXACSPlace Data"
        Me.cmbtnCDXACSPlace.ControlTag = "07c93daa-956c-4cb3-b4a9-f2c3cf02ae92"
        Me.cmbtnCDXACSPlace.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCDXACSPlace.UpdateCounter = 2
        '
        'cmbtnCDXACSState
        '
        Me.cmbtnCDXACSState.Caption = "Insert CDXACSState Data"
        Me.cmbtnCDXACSState.ControlTag = "63be690f-a6cc-4945-9d3f-14e5634486ca"
        Me.cmbtnCDXACSState.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCDXACSState.UpdateCounter = 2
        '
        'cmbtnCDXACSZCTA
        '
        Me.cmbtnCDXACSZCTA.Caption = "Insert CDXACSZCTA Data"
        Me.cmbtnCDXACSZCTA.ControlTag = "262e2f74-f690-43f6-b7cb-295dcf04ed30"
        Me.cmbtnCDXACSZCTA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCDXACSZCTA.UpdateCounter = 2
        '
        'cmbtnJALRARENTract
        '
        Me.cmbtnJALRARENTract.Caption = "Insert JALRARENTract Data"
        Me.cmbtnJALRARENTract.ControlTag = "fd56fedd-83c3-4bb2-b6b3-364fd1b13d61"
        Me.cmbtnJALRARENTract.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENTract.UpdateCounter = 2
        '
        'ctmZalvaRa
        '
        Me.ctmZalvaRa.CommandBarName = "ActiveX Control"
        Me.ctmZalvaRa.CommandBarTag = "7e4642b3-bf23-4634-a627-129bc385e841"
        Me.ctmZalvaRa.Controls.Add(Me.AdxCommandBarPopup1)
        Me.ctmZalvaRa.SupportedApp = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.ctmZalvaRa.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.ctmZalvaRa.Temporary = True
        Me.ctmZalvaRa.UpdateCounter = 20
        '
        'AdxCommandBarPopup1
        '
        Me.AdxCommandBarPopup1.Caption = "ZalvaRa Functions"
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton1)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton2)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton3)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton4)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton5)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton6)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton7)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton8)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton9)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton10)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton11)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarPopup2)
        Me.AdxCommandBarPopup1.ControlTag = "1a56142c-30ef-4ebb-957d-fe8aa59c144c"
        Me.AdxCommandBarPopup1.Temporary = True
        Me.AdxCommandBarPopup1.UpdateCounter = 7
        '
        'AdxCommandBarButton1
        '
        Me.AdxCommandBarButton1.Caption = "Repeat Last ZalvaRa Query"
        Me.AdxCommandBarButton1.ControlTag = "c49b616f-de67-41d5-8c18-dc33907a47ee"
        Me.AdxCommandBarButton1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton1.Temporary = True
        Me.AdxCommandBarButton1.UpdateCounter = 5
        '
        'AdxCommandBarButton2
        '
        Me.AdxCommandBarButton2.Caption = "Insert JALRARENZipCode Data"
        Me.AdxCommandBarButton2.ControlTag = "d052e145-82af-49e3-a403-f56ba9d7456a"
        Me.AdxCommandBarButton2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton2.Temporary = True
        Me.AdxCommandBarButton2.UpdateCounter = 5
        '
        'AdxCommandBarButton3
        '
        Me.AdxCommandBarButton3.Caption = "Insert JALRARENFindZip Function"
        Me.AdxCommandBarButton3.ControlTag = "14b022bd-6292-47ee-8037-47bfa9a783f5"
        Me.AdxCommandBarButton3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton3.Temporary = True
        Me.AdxCommandBarButton3.UpdateCounter = 7
        '
        'AdxCommandBarButton4
        '
        Me.AdxCommandBarButton4.Caption = "Insert JALRARENDistance Function"
        Me.AdxCommandBarButton4.ControlTag = "793494c5-bfa7-478e-a1ec-0414b18270ed"
        Me.AdxCommandBarButton4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton4.Temporary = True
        Me.AdxCommandBarButton4.UpdateCounter = 5
        '
        'AdxCommandBarButton5
        '
        Me.AdxCommandBarButton5.Caption = "Insert JALRARENRadius Function"
        Me.AdxCommandBarButton5.ControlTag = "22ac9a55-71b6-4994-a39f-da200f91f6f9"
        Me.AdxCommandBarButton5.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton5.Temporary = True
        Me.AdxCommandBarButton5.UpdateCounter = 5
        '
        'AdxCommandBarButton6
        '
        Me.AdxCommandBarButton6.Caption = "Insert JALRARENRouteMP Function"
        Me.AdxCommandBarButton6.ControlTag = "c30e908e-d00f-4e5d-8ec9-cd3e13f756ad"
        Me.AdxCommandBarButton6.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton6.Temporary = True
        Me.AdxCommandBarButton6.UpdateCounter = 5
        '
        'AdxCommandBarButton7
        '
        Me.AdxCommandBarButton7.Caption = "Insert JALRARENLocateMP Function"
        Me.AdxCommandBarButton7.ControlTag = "0525384e-7aa1-46b1-aa5c-ea2807055147"
        Me.AdxCommandBarButton7.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton7.Temporary = True
        Me.AdxCommandBarButton7.UpdateCounter = 5
        '
        'AdxCommandBarButton8
        '
        Me.AdxCommandBarButton8.Caption = "Insert JALRARENDistance2WP Function"
        Me.AdxCommandBarButton8.ControlTag = "142e269b-d5b0-4d83-8c06-249d949ee5df"
        Me.AdxCommandBarButton8.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton8.Temporary = True
        Me.AdxCommandBarButton8.UpdateCounter = 5
        '
        'AdxCommandBarButton9
        '
        Me.AdxCommandBarButton9.Caption = "Insert JALRARENClosestZip Function"
        Me.AdxCommandBarButton9.ControlTag = "d8c7d836-bf18-4c74-b3cf-1ebdf133a11c"
        Me.AdxCommandBarButton9.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton9.Temporary = True
        Me.AdxCommandBarButton9.UpdateCounter = 5
        '
        'AdxCommandBarButton10
        '
        Me.AdxCommandBarButton10.Caption = "Insert JALRARENZipList Function"
        Me.AdxCommandBarButton10.ControlTag = "03bb5459-23a0-4d45-a67e-1ca15ca6e816"
        Me.AdxCommandBarButton10.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton10.Temporary = True
        Me.AdxCommandBarButton10.UpdateCounter = 5
        '
        'AdxCommandBarButton11
        '
        Me.AdxCommandBarButton11.Caption = "Insert JALRARENZip4 Function"
        Me.AdxCommandBarButton11.ControlTag = "3086f326-1f05-45d4-88f2-e883327e72b9"
        Me.AdxCommandBarButton11.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton11.Temporary = True
        Me.AdxCommandBarButton11.UpdateCounter = 3
        '
        'AdxCommandBarPopup2
        '
        Me.AdxCommandBarPopup2.Caption = "Additional Data Feeds"
        Me.AdxCommandBarPopup2.ControlTag = "ad2c48a8-fad6-40cc-bfa5-3080cc6ff0d0"
        Me.AdxCommandBarPopup2.Temporary = True
        Me.AdxCommandBarPopup2.UpdateCounter = 5
        '
        'LargeIcons
        '
        Me.LargeIcons.ImageStream = CType(resources.GetObject("LargeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.LargeIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.LargeIcons.Images.SetKeyName(0, "JALRARENStreamer.png")
        Me.LargeIcons.Images.SetKeyName(1, "Repeat.png")
        Me.LargeIcons.Images.SetKeyName(2, "Account.png")
        Me.LargeIcons.Images.SetKeyName(3, "Settings.png")
        Me.LargeIcons.Images.SetKeyName(4, "Help.png")
        Me.LargeIcons.Images.SetKeyName(5, "QuickStart.png")
        Me.LargeIcons.Images.SetKeyName(6, "Website.png")
        Me.LargeIcons.Images.SetKeyName(7, "XDStaticText.png")
        '
        'rbtZalvaRa
        '
        Me.rbtZalvaRa.Caption = "ZalvaRa"
        Me.rbtZalvaRa.Controls.Add(Me.AdxRibbonGroup1)
        Me.rbtZalvaRa.Id = "adxRibbonTab_0a81911dccfb47fb874a6022fe65d0bb"
        Me.rbtZalvaRa.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonGroup1
        '
        Me.AdxRibbonGroup1.Controls.Add(Me.rbtnZalvaRa)
        Me.AdxRibbonGroup1.Controls.Add(Me.rbtnRepeatLastQuery)
        Me.AdxRibbonGroup1.Controls.Add(Me.rbtnAccount)
        Me.AdxRibbonGroup1.Controls.Add(Me.rbtnSettings)
        Me.AdxRibbonGroup1.Controls.Add(Me.rbtnHelpFile)
        Me.AdxRibbonGroup1.Controls.Add(Me.rbtnQuickStartGuide)
        Me.AdxRibbonGroup1.Controls.Add(Me.rbtnWebsite)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonMenu1)
        Me.AdxRibbonGroup1.Id = "adxRibbonGroup_527549d4f89545958f50516648745f08"
        Me.AdxRibbonGroup1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnZalvaRa
        '
        Me.rbtnZalvaRa.Caption = "ZalvaRa"
        Me.rbtnZalvaRa.Id = "adxRibbonButton_ecb44b0f87bb4d858141a15c11002121"
        Me.rbtnZalvaRa.Image = 0
        Me.rbtnZalvaRa.ImageList = Me.LargeIcons
        Me.rbtnZalvaRa.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnZalvaRa.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rbtnZalvaRa.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'rbtnRepeatLastQuery
        '
        Me.rbtnRepeatLastQuery.Caption = "Repeat Last Query"
        Me.rbtnRepeatLastQuery.Id = "adxRibbonButton_b9770d145d6d4f7997f6fb920d38a50a"
        Me.rbtnRepeatLastQuery.Image = 1
        Me.rbtnRepeatLastQuery.ImageList = Me.LargeIcons
        Me.rbtnRepeatLastQuery.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnRepeatLastQuery.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rbtnRepeatLastQuery.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'rbtnAccount
        '
        Me.rbtnAccount.Caption = "Account"
        Me.rbtnAccount.Id = "adxRibbonButton_757230c9c1aa49b0a025c359de3974d7"
        Me.rbtnAccount.Image = 2
        Me.rbtnAccount.ImageList = Me.LargeIcons
        Me.rbtnAccount.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnAccount.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rbtnAccount.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'rbtnSettings
        '
        Me.rbtnSettings.Caption = "Settings"
        Me.rbtnSettings.Id = "adxRibbonButton_ca70acd51b1841c7a820dc3034c243c1"
        Me.rbtnSettings.Image = 3
        Me.rbtnSettings.ImageList = Me.LargeIcons
        Me.rbtnSettings.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnSettings.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rbtnSettings.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'rbtnHelpFile
        '
        Me.rbtnHelpFile.Caption = "Help File"
        Me.rbtnHelpFile.Id = "adxRibbonButton_889b6ac7f99149418bbb1d45b419f15e"
        Me.rbtnHelpFile.Image = 4
        Me.rbtnHelpFile.ImageList = Me.LargeIcons
        Me.rbtnHelpFile.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnHelpFile.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rbtnHelpFile.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'rbtnQuickStartGuide
        '
        Me.rbtnQuickStartGuide.Caption = "Quick Start Guide"
        Me.rbtnQuickStartGuide.Id = "adxRibbonButton_db81f70887db4adaa4c972610ae0fee9"
        Me.rbtnQuickStartGuide.Image = 5
        Me.rbtnQuickStartGuide.ImageList = Me.LargeIcons
        Me.rbtnQuickStartGuide.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnQuickStartGuide.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rbtnQuickStartGuide.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'rbtnWebsite
        '
        Me.rbtnWebsite.Caption = "Website"
        Me.rbtnWebsite.Id = "adxRibbonButton_bd51a96524bc455a9ffc9742c5a01476"
        Me.rbtnWebsite.Image = 6
        Me.rbtnWebsite.ImageList = Me.LargeIcons
        Me.rbtnWebsite.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnWebsite.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rbtnWebsite.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxRibbonXControlSizeLarge
        '
        'AdxRibbonMenu1
        '
        Me.AdxRibbonMenu1.Caption = "Formulas"
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENZipCode)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENFindZip)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENDistance)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENRadius)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENRouteMP)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENLocateMP)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENDistance2WP)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENClosestZip)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENZipList)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENLocateBing)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENRouteBing)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENLocateMaptitude)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENRouteMaptitude)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENLocateHere)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENRouteHere)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENLocateGoogle)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnJALRARENRouteGoogle)
        Me.AdxRibbonMenu1.Controls.Add(Me.AdxRibbonMenu3)
        Me.AdxRibbonMenu1.Controls.Add(Me.AdxRibbonMenu2)
        Me.AdxRibbonMenu1.Id = "adxRibbonMenu_f26717dc0a7a4523915c12e0da19c83d"
        Me.AdxRibbonMenu1.Image = 7
        Me.AdxRibbonMenu1.ImageList = Me.LargeIcons
        Me.AdxRibbonMenu1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENZipCode
        '
        Me.rbtnJALRARENZipCode.Caption = "Insert JALRARENZipCodeData"
        Me.rbtnJALRARENZipCode.Id = "adxRibbonButton_33874ede20854ca391c015313708c659"
        Me.rbtnJALRARENZipCode.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENZipCode.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENFindZip
        '
        Me.rbtnJALRARENFindZip.Caption = "Insert JALRARENFindZip Function"
        Me.rbtnJALRARENFindZip.Id = "adxRibbonButton_7cc8c706ed214d8b899995c0b648676c"
        Me.rbtnJALRARENFindZip.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENFindZip.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENDistance
        '
        Me.rbtnJALRARENDistance.Caption = "Insert JALRARENDistance Function"
        Me.rbtnJALRARENDistance.Id = "adxRibbonButton_710916d6cb93425f89ce7cdf5ded7538"
        Me.rbtnJALRARENDistance.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENDistance.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENRadius
        '
        Me.rbtnJALRARENRadius.Caption = "Insert JALRARENRadius Function"
        Me.rbtnJALRARENRadius.Id = "adxRibbonButton_43616dcdb6bd475ab6ad9c16c3b4b67f"
        Me.rbtnJALRARENRadius.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENRadius.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENRouteMP
        '
        Me.rbtnJALRARENRouteMP.Caption = "Insert JALRARENRouteMP Function"
        Me.rbtnJALRARENRouteMP.Id = "adxRibbonButton_012ae91694954103b71d93642e0924d5"
        Me.rbtnJALRARENRouteMP.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENRouteMP.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENLocateMP
        '
        Me.rbtnJALRARENLocateMP.Caption = "Insert JALRARENLocateMP Function"
        Me.rbtnJALRARENLocateMP.Id = "adxRibbonButton_ca3d2d7e32e14cf6a9a6efdcc5b9ae3d"
        Me.rbtnJALRARENLocateMP.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENLocateMP.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENDistance2WP
        '
        Me.rbtnJALRARENDistance2WP.Caption = "Insert JALRARENDistance2WP Function"
        Me.rbtnJALRARENDistance2WP.Id = "adxRibbonButton_9e36bd64fb78461683f8c93e32b316ba"
        Me.rbtnJALRARENDistance2WP.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENDistance2WP.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENClosestZip
        '
        Me.rbtnJALRARENClosestZip.Caption = "Insert JALRARENClosestZip Function"
        Me.rbtnJALRARENClosestZip.Id = "adxRibbonButton_2e7b93cf16e74139b99bcf935edd5b49"
        Me.rbtnJALRARENClosestZip.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENClosestZip.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENZipList
        '
        Me.rbtnJALRARENZipList.Caption = "Insert JALRARENZipList Function"
        Me.rbtnJALRARENZipList.Id = "adxRibbonButton_ba84cd8086b54dcc817f7a38bfc472a7"
        Me.rbtnJALRARENZipList.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENZipList.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENLocateBing
        '
        Me.rbtnJALRARENLocateBing.Caption = "Insert JALRARENLocateBing Function"
        Me.rbtnJALRARENLocateBing.Id = "adxRibbonButton_679bb283d6dc437e880a4ebf766313f2"
        Me.rbtnJALRARENLocateBing.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENLocateBing.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENRouteBing
        '
        Me.rbtnJALRARENRouteBing.Caption = "Insert JALRARENRouteBing Function"
        Me.rbtnJALRARENRouteBing.Id = "adxRibbonButton_a15180116a9147eb8d40f67308bfc8ba"
        Me.rbtnJALRARENRouteBing.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENRouteBing.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENLocateMaptitude
        '
        Me.rbtnJALRARENLocateMaptitude.Caption = "Insert JALRARENLocateMaptitude Function"
        Me.rbtnJALRARENLocateMaptitude.Id = "adxRibbonButton_d2a5fecb95d043dab5132c3cf2b90df0"
        Me.rbtnJALRARENLocateMaptitude.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENLocateMaptitude.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENRouteMaptitude
        '
        Me.rbtnJALRARENRouteMaptitude.Caption = "Insert JALRARENRouteMaptitude Function"
        Me.rbtnJALRARENRouteMaptitude.Id = "adxRibbonButton_fca63df0d8dc42c9a576689e244c6972"
        Me.rbtnJALRARENRouteMaptitude.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENRouteMaptitude.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENLocateHere
        '
        Me.rbtnJALRARENLocateHere.Caption = "Insert JALRARENLocateHere Function"
        Me.rbtnJALRARENLocateHere.Id = "adxRibbonButton_4e85b0aee9a349cf9e05c75905985904"
        Me.rbtnJALRARENLocateHere.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENLocateHere.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENRouteHere
        '
        Me.rbtnJALRARENRouteHere.Caption = "Insert JALRARENRouteHere Function"
        Me.rbtnJALRARENRouteHere.Id = "adxRibbonButton_c9310edf325f4f99b07ab654e3ed14e9"
        Me.rbtnJALRARENRouteHere.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENRouteHere.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonMenu3
        '
        Me.AdxRibbonMenu3.Caption = "JALRARENGeoData Functions"
        Me.AdxRibbonMenu3.Controls.Add(Me.rbtnJALRARENGeoDataUsage)
        Me.AdxRibbonMenu3.Controls.Add(Me.rbtnJALRARENZip4)
        Me.AdxRibbonMenu3.Id = "adxRibbonMenu_57710bd6aaf0448aae94a7756e08ce58"
        Me.AdxRibbonMenu3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu3.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENGeoDataUsage
        '
        Me.rbtnJALRARENGeoDataUsage.Caption = "Token Usage"
        Me.rbtnJALRARENGeoDataUsage.Id = "adxRibbonButton_db826c516c9a4390859d5b42da76744a"
        Me.rbtnJALRARENGeoDataUsage.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENGeoDataUsage.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENZip4
        '
        Me.rbtnJALRARENZip4.Caption = "Insert JALRARENZip4 Function"
        Me.rbtnJALRARENZip4.Id = "adxRibbonButton_a647a213588d47eb970036bc1b3a9c89"
        Me.rbtnJALRARENZip4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENZip4.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonMenu2
        '
        Me.AdxRibbonMenu2.Caption = "Additional Data Feeds"
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnJALRARENAreaCode)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnJALRARENState)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnJALRARENCounty)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnJALRARENCity)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnJALRARENCensus2020)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnJALRARENCensus2010)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnJALRARENCensus)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnJALRARENCensus2)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnCDXCBSA)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnCDXACSCBSA)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnCDXACSCounty)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnCDXACSPlace)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnCDXACSState)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnCDXACSZCTA)
        Me.AdxRibbonMenu2.Controls.Add(Me.rbtnJALRARENTract)
        Me.AdxRibbonMenu2.Id = "adxRibbonMenu_002aa1844b104704af4d996ab2a44816"
        Me.AdxRibbonMenu2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu2.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENAreaCode
        '
        Me.rbtnJALRARENAreaCode.Caption = "Insert JALRARENAreaCode Data"
        Me.rbtnJALRARENAreaCode.Id = "adxRibbonButton_d8222757e9434afd9c267fde3efd07e5"
        Me.rbtnJALRARENAreaCode.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENAreaCode.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENState
        '
        Me.rbtnJALRARENState.Caption = "Insert JALRARENState Data"
        Me.rbtnJALRARENState.Id = "adxRibbonButton_a3517190f2ac40d2a012783d7ecfd3ec"
        Me.rbtnJALRARENState.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENState.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENCounty
        '
        Me.rbtnJALRARENCounty.Caption = "Insert JALRARENCounty Data"
        Me.rbtnJALRARENCounty.Id = "adxRibbonButton_aa1621cfc3f3427ab77a436a8a16d9a0"
        Me.rbtnJALRARENCounty.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENCounty.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENCity
        '
        Me.rbtnJALRARENCity.Caption = "Insert JALRARENCity Data"
        Me.rbtnJALRARENCity.Id = "adxRibbonButton_5d3ee25fa84c4981898d2359ec1ea4e4"
        Me.rbtnJALRARENCity.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENCity.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENCensus2020
        '
        Me.rbtnJALRARENCensus2020.Caption = "Insert JALRARENCensus2020 Data"
        Me.rbtnJALRARENCensus2020.Id = "adxRibbonButton_daa5ddc46e0644bc8eff35bfa86954b1"
        Me.rbtnJALRARENCensus2020.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENCensus2020.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENCensus2010
        '
        Me.rbtnJALRARENCensus2010.Caption = "Insert JALRARENCensus2010 Data"
        Me.rbtnJALRARENCensus2010.Id = "adxRibbonButton_466cea80fa0944618699b5cbb2e4cdf9"
        Me.rbtnJALRARENCensus2010.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENCensus2010.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENCensus
        '
        Me.rbtnJALRARENCensus.Caption = "Insert JALRARENCensus (2000) Data"
        Me.rbtnJALRARENCensus.Id = "adxRibbonButton_a4be89f067254a6989d5f85fda9d6257"
        Me.rbtnJALRARENCensus.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENCensus.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENCensus2
        '
        Me.rbtnJALRARENCensus2.Caption = "Insert JALRARENCensus2 (2000) Data"
        Me.rbtnJALRARENCensus2.Id = "adxRibbonButton_ccdf014087684a70b23fe0fe00105f4f"
        Me.rbtnJALRARENCensus2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENCensus2.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnCDXCBSA
        '
        Me.rbtnCDXCBSA.Caption = "Insert CDXCBSA Data"
        Me.rbtnCDXCBSA.Id = "adxRibbonButton_ea78bf49e2604194bea42e591c66d7bb"
        Me.rbtnCDXCBSA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnCDXCBSA.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnCDXACSCBSA
        '
        Me.rbtnCDXACSCBSA.Caption = "Insert CDXACSCBSA Data"
        Me.rbtnCDXACSCBSA.Id = "adxRibbonButton_a74b222cda7a477da8015c582788f614"
        Me.rbtnCDXACSCBSA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnCDXACSCBSA.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnCDXACSCounty
        '
        Me.rbtnCDXACSCounty.Caption = "Insert CDXACSCounty Data"
        Me.rbtnCDXACSCounty.Id = "adxRibbonButton_b461b1141f49454c90fbdfdabf5cd601"
        Me.rbtnCDXACSCounty.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnCDXACSCounty.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnCDXACSPlace
        '
        Me.rbtnCDXACSPlace.Caption = "Insert CDXACSPlace Data"
        Me.rbtnCDXACSPlace.Id = "adxRibbonButton_36df01c6b6c74fa0b07c50d19d994d9a"
        Me.rbtnCDXACSPlace.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnCDXACSPlace.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnCDXACSState
        '
        Me.rbtnCDXACSState.Caption = "Insert CDXACSState Data"
        Me.rbtnCDXACSState.Id = "adxRibbonButton_a5f801f1667449dba8bb7c81c87233bf"
        Me.rbtnCDXACSState.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnCDXACSState.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnCDXACSZCTA
        '
        Me.rbtnCDXACSZCTA.Caption = "Insert CDXACSZCTA Data"
        Me.rbtnCDXACSZCTA.Id = "adxRibbonButton_4bfce815c08a4806b5d9182222eac288"
        Me.rbtnCDXACSZCTA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnCDXACSZCTA.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENTract
        '
        Me.rbtnJALRARENTract.Caption = "Insert JALRARENTract Data"
        Me.rbtnJALRARENTract.Id = "adxRibbonButton_6bedb7fd69d54970a5bed99a510aa2b1"
        Me.rbtnJALRARENTract.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENTract.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'ZipStreamContextMenu1
        '
        Me.ZipStreamContextMenu1.CommandBarName = "Cell"
        Me.ZipStreamContextMenu1.CommandBarTag = "e291a0da-e479-4f69-adef-b25fb8cf5b27"
        Me.ZipStreamContextMenu1.Controls.Add(Me.AdxCommandBarPopup3)
        Me.ZipStreamContextMenu1.SupportedApp = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.ZipStreamContextMenu1.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.ZipStreamContextMenu1.Temporary = True
        Me.ZipStreamContextMenu1.UpdateCounter = 20
        '
        'AdxCommandBarPopup3
        '
        Me.AdxCommandBarPopup3.BeforeID = 21
        Me.AdxCommandBarPopup3.Caption = "ZalvaRa Functions ..."
        Me.AdxCommandBarPopup3.Controls.Add(Me.cellRepeatLastQuery)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnZipCode)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnFindZip)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnDistance)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnRadius)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnRouteMP)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnLocateMP)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnDistance2WP)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnClosestZip)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnZipList)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnLocateBing)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnRouteBing)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnLocateMaptitude)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnRouteMaptitude)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnLocateHere)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnRouteHere)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnLocateGoogle)
        Me.AdxCommandBarPopup3.Controls.Add(Me.cmbtnRouteGoogle)
        Me.AdxCommandBarPopup3.Controls.Add(Me.AdxCommandBarPopup8)
        Me.AdxCommandBarPopup3.Controls.Add(Me.AdxCommandBarPopup4)
        Me.AdxCommandBarPopup3.ControlTag = "f116685b-1981-4783-9fd3-f6f275b96719"
        Me.AdxCommandBarPopup3.Temporary = True
        Me.AdxCommandBarPopup3.UpdateCounter = 4
        '
        'cellRepeatLastQuery
        '
        Me.cellRepeatLastQuery.Caption = "Repeat Last ZalvaRa Query"
        Me.cellRepeatLastQuery.ControlTag = "1a0ca688-862e-44cc-92d8-93446b73ee14"
        Me.cellRepeatLastQuery.Enabled = False
        Me.cellRepeatLastQuery.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cellRepeatLastQuery.Temporary = True
        Me.cellRepeatLastQuery.UpdateCounter = 10
        '
        'cmbtnZipCode
        '
        Me.cmbtnZipCode.Caption = "Insert JALRARENZipCode Data"
        Me.cmbtnZipCode.ControlTag = "f843527a-d71c-471e-83e6-88de5b090cb2"
        Me.cmbtnZipCode.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnZipCode.Temporary = True
        Me.cmbtnZipCode.UpdateCounter = 10
        '
        'cmbtnFindZip
        '
        Me.cmbtnFindZip.Caption = "Insert JALRARENFindZip Function"
        Me.cmbtnFindZip.ControlTag = "e95ff414-76d0-4e67-97a6-8457432937db"
        Me.cmbtnFindZip.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnFindZip.Temporary = True
        Me.cmbtnFindZip.UpdateCounter = 8
        '
        'cmbtnDistance
        '
        Me.cmbtnDistance.Caption = "Insert JALRARENDistance Function"
        Me.cmbtnDistance.ControlTag = "0554c0ef-d4af-4aa2-a25d-928087a68360"
        Me.cmbtnDistance.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnDistance.Temporary = True
        Me.cmbtnDistance.UpdateCounter = 8
        '
        'cmbtnRadius
        '
        Me.cmbtnRadius.Caption = "Insert JALRARENRadius Function"
        Me.cmbtnRadius.ControlTag = "2b395291-1b76-4e6f-b527-176e1af62c88"
        Me.cmbtnRadius.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnRadius.Temporary = True
        Me.cmbtnRadius.UpdateCounter = 8
        '
        'cmbtnRouteMP
        '
        Me.cmbtnRouteMP.Caption = "Insert JALRARENRouteMP Function"
        Me.cmbtnRouteMP.ControlTag = "0d973abd-43db-4b69-9e66-9eee6228847d"
        Me.cmbtnRouteMP.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnRouteMP.Temporary = True
        Me.cmbtnRouteMP.UpdateCounter = 8
        '
        'cmbtnLocateMP
        '
        Me.cmbtnLocateMP.Caption = "Insert JALRARENLocateMP Function"
        Me.cmbtnLocateMP.ControlTag = "c7e1bfb7-6605-4db1-839b-fd6eb61806d6"
        Me.cmbtnLocateMP.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnLocateMP.Temporary = True
        Me.cmbtnLocateMP.UpdateCounter = 8
        '
        'cmbtnDistance2WP
        '
        Me.cmbtnDistance2WP.Caption = "Insert JALRARENDistance2WP Function"
        Me.cmbtnDistance2WP.ControlTag = "56100988-1e53-4d89-9943-fd481de33987"
        Me.cmbtnDistance2WP.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnDistance2WP.Temporary = True
        Me.cmbtnDistance2WP.UpdateCounter = 8
        '
        'cmbtnClosestZip
        '
        Me.cmbtnClosestZip.Caption = "Insert JALRARENClosestZip Function"
        Me.cmbtnClosestZip.ControlTag = "e055e926-0e7b-4225-b76a-33efaf975376"
        Me.cmbtnClosestZip.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnClosestZip.Temporary = True
        Me.cmbtnClosestZip.UpdateCounter = 10
        '
        'cmbtnZipList
        '
        Me.cmbtnZipList.Caption = "Insert JALRARENZipList Function"
        Me.cmbtnZipList.ControlTag = "10413f28-c145-4be9-ac89-7821c453ebed"
        Me.cmbtnZipList.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnZipList.Temporary = True
        Me.cmbtnZipList.UpdateCounter = 8
        '
        'cmbtnLocateBing
        '
        Me.cmbtnLocateBing.Caption = "Insert JALRARENLocateBing Function"
        Me.cmbtnLocateBing.ControlTag = "c7e1bfb7-6605-4db1-839b-fd6eb61806zy"
        Me.cmbtnLocateBing.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnLocateBing.Temporary = True
        Me.cmbtnLocateBing.UpdateCounter = 8
        '
        'cmbtnRouteBing
        '
        Me.cmbtnRouteBing.Caption = "Insert JALRARENRouteBing Function"
        Me.cmbtnRouteBing.ControlTag = "d4b956b2-3101-432b-a908-64364ac81c34"
        Me.cmbtnRouteBing.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnRouteBing.Temporary = True
        '
        'cmbtnLocateMaptitude
        '
        Me.cmbtnLocateMaptitude.Caption = "Insert JALRARENLocateMaptitude Function"
        Me.cmbtnLocateMaptitude.ControlTag = "f7bcdc95-6257-49e3-9643-c44b88dffc6b"
        Me.cmbtnLocateMaptitude.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnLocateMaptitude.Temporary = True
        Me.cmbtnLocateMaptitude.UpdateCounter = 2
        '
        'cmbtnRouteMaptitude
        '
        Me.cmbtnRouteMaptitude.Caption = "Insert JALRARENRouteMaptitude Function"
        Me.cmbtnRouteMaptitude.ControlTag = "a417ad24-cc15-4195-a43d-b32ac15bf371"
        Me.cmbtnRouteMaptitude.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnRouteMaptitude.Temporary = True
        Me.cmbtnRouteMaptitude.UpdateCounter = 9
        '
        'cmbtnLocateHere
        '
        Me.cmbtnLocateHere.Caption = "Insert JALRARENLocateHere Function"
        Me.cmbtnLocateHere.ControlTag = "01252769-289e-4632-991b-823f440e7af3"
        Me.cmbtnLocateHere.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnLocateHere.Temporary = True
        Me.cmbtnLocateHere.UpdateCounter = 8
        '
        'cmbtnRouteHere
        '
        Me.cmbtnRouteHere.Caption = "Insert JALRARENRouteHere Function"
        Me.cmbtnRouteHere.ControlTag = "bc79dbcd-c6ac-4e9a-8de7-cb0755fd87a7"
        Me.cmbtnRouteHere.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnRouteHere.Temporary = True
        Me.cmbtnRouteHere.UpdateCounter = 5
        '
        'AdxCommandBarPopup8
        '
        Me.AdxCommandBarPopup8.Caption = "JALRARENGeoData Functions"
        Me.AdxCommandBarPopup8.Controls.Add(Me.cmbtnJALRARENGeoDataUsage1)
        Me.AdxCommandBarPopup8.Controls.Add(Me.cmbtnZip4)
        Me.AdxCommandBarPopup8.ControlTag = "e0cf7c9b-f358-4c46-b319-8f088d8010f3"
        Me.AdxCommandBarPopup8.Temporary = True
        Me.AdxCommandBarPopup8.UpdateCounter = 1
        '
        'cmbtnJALRARENGeoDataUsage1
        '
        Me.cmbtnJALRARENGeoDataUsage1.Caption = "Token Usage"
        Me.cmbtnJALRARENGeoDataUsage1.ControlTag = "8315f633-6411-4c52-9de5-3400df0fe17a"
        Me.cmbtnJALRARENGeoDataUsage1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENGeoDataUsage1.Temporary = True
        Me.cmbtnJALRARENGeoDataUsage1.UpdateCounter = 9
        '
        'cmbtnZip4
        '
        Me.cmbtnZip4.Caption = "Insert JALRARENZip4 Function"
        Me.cmbtnZip4.ControlTag = "d57499af-ddf0-4b59-840d-45f4d16bbd72"
        Me.cmbtnZip4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnZip4.Temporary = True
        Me.cmbtnZip4.UpdateCounter = 8
        '
        'AdxCommandBarPopup4
        '
        Me.AdxCommandBarPopup4.Caption = "Additional Data Feeds"
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnAreaCode)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnStateData)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnCountyData)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnCity)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnCensus2020)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnCensus2010)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnCensus)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnCensus2)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnCBSA)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnACSCBSA)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnACSCounty)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnACSPlace)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnACSState)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnACSZCTA)
        Me.AdxCommandBarPopup4.Controls.Add(Me.cmbtnTract)
        Me.AdxCommandBarPopup4.ControlTag = "b4f1a1f9-71a2-42cd-81a1-08b83a0768af"
        Me.AdxCommandBarPopup4.Temporary = True
        Me.AdxCommandBarPopup4.UpdateCounter = 3
        '
        'cmbtnAreaCode
        '
        Me.cmbtnAreaCode.Caption = "Insert JALRARENAreaCode Data"
        Me.cmbtnAreaCode.ControlTag = "789d904a-b482-445b-971e-27a43de16cce"
        Me.cmbtnAreaCode.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnAreaCode.Temporary = True
        Me.cmbtnAreaCode.UpdateCounter = 8
        '
        'cmbtnStateData
        '
        Me.cmbtnStateData.Caption = "Insert JALRARENState Data"
        Me.cmbtnStateData.ControlTag = "16d64b5c-87e6-428d-a524-9f3fc7a27943"
        Me.cmbtnStateData.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnStateData.Temporary = True
        Me.cmbtnStateData.UpdateCounter = 9
        '
        'cmbtnCountyData
        '
        Me.cmbtnCountyData.Caption = "Insert JALRARENCounty Data"
        Me.cmbtnCountyData.ControlTag = "487b6f0d-7fd4-41d7-9f29-da4794baa26a"
        Me.cmbtnCountyData.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCountyData.Temporary = True
        Me.cmbtnCountyData.UpdateCounter = 9
        '
        'cmbtnCity
        '
        Me.cmbtnCity.Caption = "Insert JALRARENCity Data"
        Me.cmbtnCity.ControlTag = "1c65b189-fbc6-4051-beae-ad460b0ee908"
        Me.cmbtnCity.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCity.Temporary = True
        Me.cmbtnCity.UpdateCounter = 9
        '
        'cmbtnCensus2020
        '
        Me.cmbtnCensus2020.Caption = "Insert JALRARENCensus2020 Data"
        Me.cmbtnCensus2020.ControlTag = "d2b33d1d-87d0-4a34-9104-17cda90868e5"
        Me.cmbtnCensus2020.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCensus2020.Temporary = True
        Me.cmbtnCensus2020.UpdateCounter = 1
        '
        'cmbtnCensus2010
        '
        Me.cmbtnCensus2010.Caption = "Insert JALRARENCensus2010 Data"
        Me.cmbtnCensus2010.ControlTag = "a689e396-8f0b-4596-85ef-ce4ba084ad5e"
        Me.cmbtnCensus2010.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCensus2010.Temporary = True
        Me.cmbtnCensus2010.UpdateCounter = 8
        '
        'cmbtnCensus
        '
        Me.cmbtnCensus.Caption = "Insert JALRARENCensus (2000) Data"
        Me.cmbtnCensus.ControlTag = "46eb4f0e-59dc-482c-9164-18754647a015"
        Me.cmbtnCensus.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCensus.Temporary = True
        Me.cmbtnCensus.UpdateCounter = 9
        '
        'cmbtnCensus2
        '
        Me.cmbtnCensus2.Caption = "Insert JALRARENCensus2 (2000) Data"
        Me.cmbtnCensus2.ControlTag = "ba12abe4-4b1c-4d94-b2d1-e25cde8cdb40"
        Me.cmbtnCensus2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCensus2.Temporary = True
        Me.cmbtnCensus2.UpdateCounter = 8
        '
        'cmbtnCBSA
        '
        Me.cmbtnCBSA.Caption = "Insert CDXCBSA Data"
        Me.cmbtnCBSA.ControlTag = "e1f0792e-368c-426e-a0a7-ca0665f6136a"
        Me.cmbtnCBSA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnCBSA.Temporary = True
        Me.cmbtnCBSA.UpdateCounter = 8
        '
        'cmbtnACSCBSA
        '
        Me.cmbtnACSCBSA.Caption = "Insert CDXACSCBSA Data"
        Me.cmbtnACSCBSA.ControlTag = "1a6acde0-cad4-442d-b561-6b5585d3e8a0"
        Me.cmbtnACSCBSA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnACSCBSA.Temporary = True
        Me.cmbtnACSCBSA.UpdateCounter = 9
        '
        'cmbtnACSCounty
        '
        Me.cmbtnACSCounty.Caption = "Insert CDXACSCounty Data"
        Me.cmbtnACSCounty.ControlTag = "d3d7e90c-24e6-4c78-aee0-169eb77ab13c"
        Me.cmbtnACSCounty.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnACSCounty.Temporary = True
        Me.cmbtnACSCounty.UpdateCounter = 8
        '
        'cmbtnACSPlace
        '
        Me.cmbtnACSPlace.Caption = "Insert CDXACSPlace Data"
        Me.cmbtnACSPlace.ControlTag = "2a00e1cf-0709-4957-9ae6-175e66573210"
        Me.cmbtnACSPlace.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnACSPlace.Temporary = True
        Me.cmbtnACSPlace.UpdateCounter = 9
        '
        'cmbtnACSState
        '
        Me.cmbtnACSState.Caption = "Insert CDXACSState Data"
        Me.cmbtnACSState.ControlTag = "ff4f6d10-e32f-4ca9-a347-4508e837c2a1"
        Me.cmbtnACSState.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnACSState.Temporary = True
        Me.cmbtnACSState.UpdateCounter = 8
        '
        'cmbtnACSZCTA
        '
        Me.cmbtnACSZCTA.Caption = "Insert CDXACSZCTA Data"
        Me.cmbtnACSZCTA.ControlTag = "d23dd5b8-8fb0-423d-b779-9ce1f2b31bfc"
        Me.cmbtnACSZCTA.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnACSZCTA.Temporary = True
        Me.cmbtnACSZCTA.UpdateCounter = 8
        '
        'cmbtnTract
        '
        Me.cmbtnTract.Caption = "Insert JALRARENTract Data"
        Me.cmbtnTract.ControlTag = "a14bc804-0a1f-46b5-87d0-ba8d7b4dddc8"
        Me.cmbtnTract.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnTract.Temporary = True
        Me.cmbtnTract.UpdateCounter = 8
        '
        'AdxRibbonButton1
        '
        Me.AdxRibbonButton1.Caption = "Insert JALRARENLocateHere Function"
        Me.AdxRibbonButton1.Id = "adxRibbonButton_4e85b0aee9a349cf9e05c75905985904"
        Me.AdxRibbonButton1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButton1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENLocateGoogle
        '
        Me.rbtnJALRARENLocateGoogle.Caption = "Insert JALRARENLocateGoogle Function"
        Me.rbtnJALRARENLocateGoogle.Id = "adxRibbonButton_8bad3b7b47ed4a1d809c866b9badf8a9"
        Me.rbtnJALRARENLocateGoogle.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENLocateGoogle.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'rbtnJALRARENRouteGoogle
        '
        Me.rbtnJALRARENRouteGoogle.Caption = "Insert JALRARENRouteGoogle Function"
        Me.rbtnJALRARENRouteGoogle.Id = "adxRibbonButton_b885b4708eae449fa61c0069d7505c92"
        Me.rbtnJALRARENRouteGoogle.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnJALRARENRouteGoogle.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'cmbtnJALRARENLocateGoogle
        '
        Me.cmbtnJALRARENLocateGoogle.Caption = "Insert JALRARENLocateGoogle Function"
        Me.cmbtnJALRARENLocateGoogle.ControlTag = "be47317c-caad-4bec-8cb0-6b29820675f8"
        Me.cmbtnJALRARENLocateGoogle.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENLocateGoogle.UpdateCounter = 2
        '
        'cmbtnJALRARENRouteGoogle
        '
        Me.cmbtnJALRARENRouteGoogle.Caption = "Insert JALRARENRouteGoogle Function"
        Me.cmbtnJALRARENRouteGoogle.ControlTag = "692c0823-89b3-4228-b855-4416810be43a"
        Me.cmbtnJALRARENRouteGoogle.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnJALRARENRouteGoogle.UpdateCounter = 2
        '
        'cmbtnLocateGoogle
        '
        Me.cmbtnLocateGoogle.Caption = "Insert JALRARENLocateGoogle Function"
        Me.cmbtnLocateGoogle.ControlTag = "3ffa553b-81b5-4bd4-a3a3-14e1703aeeb1"
        Me.cmbtnLocateGoogle.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnLocateGoogle.Temporary = True
        Me.cmbtnLocateGoogle.UpdateCounter = 2
        '
        'cmbtnRouteGoogle
        '
        Me.cmbtnRouteGoogle.Caption = "Insert JALRARENRouteGoogle Function"
        Me.cmbtnRouteGoogle.ControlTag = "44e3d756-b5c7-41a3-b350-0ae5fae1edc8"
        Me.cmbtnRouteGoogle.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.cmbtnRouteGoogle.Temporary = True
        Me.cmbtnRouteGoogle.UpdateCounter = 4
        '
        'AddinModule
        '
        Me.AddinName = "ZalvaRa"
        Me.RegisterForAllUsers = True
        Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel

    End Sub
#End Region
End Class
