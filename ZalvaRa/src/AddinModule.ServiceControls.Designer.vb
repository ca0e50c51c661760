Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Friend WithEvents rbtnJALRARENGeoDataUsage As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmbtnLocateMaptitude As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnJALRARENLocateMaptitude As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents rbtnJALRARENLocateMaptitude As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENRouteMaptitude As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmbtnJALRARENRouteMaptitude As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnRouteMaptitude As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents rbtnJALRARENRouteHere As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmbtnJALRARENRouteHere As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnRouteHere As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents rbtnJALRARENLocateHere As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmbtnJALRARENLocateHere As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnLocateHere As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents rbtnJALRARENCensus2020 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmbtnJALRARENCensus2020 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnCensus2020 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents rbtnJALRARENLocateGoogle As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton1 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnJALRARENRouteGoogle As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents cmbtnJALRARENLocateGoogle As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnJALRARENRouteGoogle As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnLocateGoogle As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents cmbtnRouteGoogle As AddinExpress.MSO.ADXCommandBarButton

End Class
