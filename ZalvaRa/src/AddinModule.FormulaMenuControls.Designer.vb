Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule
    
    Friend WithEvents rbtnJALRARENTract As AddinExpress.MSO.ADXRibbonButton
    
    Friend WithEvents AdxCommandBarPopup5 As AddinExpress.MSO.ADXCommandBarPopup
    
    Friend WithEvents cmbtnJALRARENZipCode As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENFindZip As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENDistance As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENRadius As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENRouteMP As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENLocateMP As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENDistance2WP As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENClosestZip As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENZipList As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents AdxCommandBarPopup6 As AddinExpress.MSO.ADXCommandBarPopup
    
    Friend WithEvents cmbtnJALRARENAreaCode As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENState As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENCounty As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENCity As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENCensus2010 As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENCensus As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENCensus2 As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnCDXCBSA As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnCDXACSCBSA As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnCDXACSCounty As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnCDXACSPlace As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnCDXACSState As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnCDXACSZCTA As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENTract As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents rbtnJALRARENLocateBing As AddinExpress.MSO.ADXRibbonButton
    
    Friend WithEvents cmbtnJALRARENLocateBing As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENRouteBing As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents rbtnJALRARENRouteBing As AddinExpress.MSO.ADXRibbonButton
    
    Friend WithEvents AdxCommandBarButton11 As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents cmbtnJALRARENZip4 As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents rbtnJALRARENZip4 As AddinExpress.MSO.ADXRibbonButton
    
    Friend WithEvents cmbtnZip4 As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents AdxCommandBarPopup7 As AddinExpress.MSO.ADXCommandBarPopup
    
    Friend WithEvents cmbtnJALRARENGeoDataUsage As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents AdxCommandBarPopup8 As AddinExpress.MSO.ADXCommandBarPopup
    
    Friend WithEvents cmbtnJALRARENGeoDataUsage1 As AddinExpress.MSO.ADXCommandBarButton
    
    Friend WithEvents AdxRibbonMenu3 As AddinExpress.MSO.ADXRibbonMenu
End Class
