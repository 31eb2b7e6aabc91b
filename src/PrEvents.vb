' Three shared events report whether a capture or selection step worked, and the raise methods
' fire them from other code. Each design method makes its delegate the event's next step. It first
' detaches the handlers named in the matching removeAll method, then attaches the given one, so a
' repeated design call does not leave an earlier step running as well. A delegate outside those
' lists stays attached until it is removed some other way.
Partial Public Class PrEvents

    ''' <summary>
    ''' Declaring these events with a parameter list makes Visual Basic generate the matching
    ''' EventHandler delegate types that the design methods take.
    ''' </summary>
    Public Shared Event CaptureScreenReady(ByVal worked As Boolean)
    Public Shared Event CaptureRegionReady(ByVal worked As Boolean)
    Public Shared Event SelectedWindowReady(ByVal worked As Boolean)

    Public Shared Sub raiseCaptureScreenReady(ByVal w As Boolean)
        RaiseEvent CaptureScreenReady(w)
    End Sub

    Public Shared Sub raiseCaptureRegionReady(ByVal w As Boolean)
        RaiseEvent CaptureRegionReady(w)
    End Sub

    Public Shared Sub raiseSelectedWindowReady(ByVal w As Boolean)
        RaiseEvent SelectedWindowReady(w)
    End Sub


    Public Shared Sub designCaptureScreenReadyHandler(ByVal d As CaptureScreenReadyEventHandler)
        removeAllCaptureScreenReadyHandlers()
        AddHandler PrEvents.CaptureScreenReady, d
    End Sub

    Public Shared Sub designCaptureRegionReadyHandler(ByVal d As CaptureRegionReadyEventHandler)
        removeAllCaptureRegionReadyHandlers()
        AddHandler PrEvents.CaptureRegionReady, d
    End Sub

    Public Shared Sub designSelectedWindowReadyHandler(ByVal d As SelectedWindowReadyEventHandler)
        removeAllSelectedWindowReadyHandlers()
        AddHandler PrEvents.SelectedWindowReady, d
    End Sub

    Public Shared Sub removeAllCaptureScreenReadyHandlers()
        ' Same rule: only the preview, the crop and the region selection are detached.
        RemoveHandler PrEvents.CaptureScreenReady, AddressOf CaptureTools.imagePreviewShow
        RemoveHandler PrEvents.CaptureScreenReady, AddressOf CaptureTools.doCrop
        RemoveHandler PrEvents.CaptureScreenReady, AddressOf Tools.myRegionSelector.startSelection
    End Sub

    Public Shared Sub removeAllCaptureRegionReadyHandlers()
        ' projectRegion takes the event's Boolean parameter, so it can be attached to this event
        ' directly.
        RemoveHandler PrEvents.CaptureRegionReady, AddressOf projectRegion
        RemoveHandler PrEvents.CaptureRegionReady, AddressOf CaptureTools.doCrop
    End Sub

    Public Shared Sub removeAllSelectedWindowReadyHandlers()
        RemoveHandler PrEvents.SelectedWindowReady, AddressOf CaptureTools.capturePointedWindow
        RemoveHandler PrEvents.SelectedWindowReady, AddressOf projectPointedWindow
    End Sub

End Class
