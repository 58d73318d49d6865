''' <summary>
''' What a UserControl needs to behave as one ActiveX control in a COM host: OLE colours, and focus
''' and validation for the control as a whole. Managed code only.
''' </summary>
Friend Module ActiveXControlHelpers
    ' The system colours by their Windows index (COLOR_SCROLLBAR is 0); an OLE colour with the high
    ' bit set names one by that index. Index 25 names none.
    Private ReadOnly SystemColorsByIndex As KnownColor() = {
        KnownColor.ScrollBar, KnownColor.Desktop, KnownColor.ActiveCaption, KnownColor.InactiveCaption,
        KnownColor.Menu, KnownColor.Window, KnownColor.WindowFrame, KnownColor.MenuText, KnownColor.WindowText,
        KnownColor.ActiveCaptionText, KnownColor.ActiveBorder, KnownColor.InactiveBorder, KnownColor.AppWorkspace,
        KnownColor.Highlight, KnownColor.HighlightText, KnownColor.Control, KnownColor.ControlDark,
        KnownColor.GrayText, KnownColor.ControlText, KnownColor.InactiveCaptionText, KnownColor.ControlLightLight,
        KnownColor.ControlDarkDark, KnownColor.ControlLight, KnownColor.InfoText, KnownColor.Info, Nothing,
        KnownColor.HotTrack, KnownColor.GradientActiveCaption, KnownColor.GradientInactiveCaption,
        KnownColor.MenuHighlight, KnownColor.MenuBar}

    ''' <summary>
    ''' The OLE colour for a Color: 0x00BBGGRR, or &amp;H80000000 Or the index of a system colour.
    ''' </summary>
    Public Function GetOleColorFromColor(ByVal color As Color) As Integer
        Dim index = If(color.IsSystemColor, Array.IndexOf(SystemColorsByIndex, color.ToKnownColor()), -1)
        If index >= 0 Then Return index Or &H80000000
        Return ColorTranslator.ToOle(color)
    End Function

    Public Function GetColorFromOleColor(ByVal oleColor As Integer) As Color
        If oleColor < 0 Then Return Color.FromKnownColor(SystemColorsByIndex(oleColor And &HFF))
        Return ColorTranslator.FromOle(oleColor)
    End Function

    ''' <summary>
    ''' Runs handler whenever focus leaves control or any control inside it, present or added later.
    ''' </summary>
    Public Sub WireUpHandlers(ByVal control As Control, ByVal handler As EventHandler)
        AddHandler control.LostFocus, handler
        AddHandler control.ControlAdded, Sub(sender, e) WireUpHandlers(e.Control, handler)
        For Each child As Control In control.Controls
            WireUpHandlers(child, handler)
        Next
    End Sub

    ''' <summary>
    ''' Called when the UserControl loses focus. Where focus went outside it, the UserControl drops
    ''' its remembered active child, so that it does not send focus back inside and the control the
    ''' user moved to keeps it.
    ''' </summary>
    Public Sub HandleFocus(ByVal control As UserControl)
        If Not control.ContainsFocus Then control.ActiveControl = Nothing
    End Sub
End Module
