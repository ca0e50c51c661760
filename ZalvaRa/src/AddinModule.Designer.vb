Imports AddinExpress.MSO
Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Friend WithEvents cmbtnAreaCode As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnStateData As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnCountyData As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnCity As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnCensus2010 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnCensus As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnCensus2 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnCBSA As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnACSCBSA As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnACSCounty As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnACSPlace As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnACSState As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnACSZCTA As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnTract As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxRibbonMenu1 As AddinExpress.MSO.ADXRibbonMenu

    Friend WithEvents rbtnJALRARENZipCode As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENFindZip As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENDistance As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENRadius As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENRouteMP As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENLocateMP As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENDistance2WP As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENClosestZip As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENZipList As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenu2 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents rbtnJALRARENAreaCode As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENState As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENCounty As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENCity As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENCensus2010 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENCensus As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENCensus2 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnCDXCBSA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnCDXACSCBSA As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnCDXACSCounty As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnCDXACSPlace As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnCDXACSState As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnCDXACSZCTA As AddinExpress.MSO.ADXRibbonButton

End Class
