' Exposes a Windows Forms user control to COM hosts as an ActiveX-style control, and forwards all
' real work to the embedded VbaControl1. The registration hooks hand the type to ComRegistration
' when the assembly is registered or unregistered for COM. Click and double-click on the control,
' and terminal-list and status changes from VbaControl1, are raised again as parameterless COM
' events. Colors, visibility and enabled state are exposed in COM-friendly types. WndProc and the
' ControlAdded and validation handlers raise Enter, Leave, Validating and Validated themselves, so
' focus and validation work inside a COM container.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' Part of the CalteLin project, a COM callable wrapper around the PrivifenConnectControl.
''' </summary>
''' <remarks></remarks>
<ComClass(CalteLin.ClassId, CalteLin.InterfaceId, CalteLin.EventsId)> _
Partial Public Class CalteLin
    ''' <summary>
    ''' This is the one identification to permanently identify (a Guid)
    ''' </summary>
    ''' <remarks>Required for ActiveX Component identification</remarks>
    Public Const ClassId As String = "b6ebf8f2-03d3-4d51-82d2-8e8adcf09751"
    ''' <summary>
    ''' The interface ID (IID).
    ''' </summary>
    ''' <remarks></remarks>
    Public Const InterfaceId As String = "7ff41b12-bd8d-4f00-9be2-2fe2260c2e98"
    ''' <summary>
    ''' ComClass uses this ID for the source interface that carries the public events to COM
    ''' clients. If any of the three ID strings changes, registered clients will point to a
    ''' different class or interface.
    ''' </summary>
    Public Const EventsId As String = "94b4a326-37fe-4425-8e91-5784994da56a"


    ''' <summary>
    ''' OnCreateControl is called directly here, so any work done on control creation runs during
    ''' construction, before a host has sited the control.
    ''' </summary>
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Raise Load event
        Me.OnCreateControl()
    End Sub

#Region "COM Registration Function(s)"

    ''' <summary>
    ''' This function is required for Registration of the .dll
    ''' </summary>
    ''' <param name="t">Type</param>
    ''' <remarks></remarks>
    <ComRegisterFunctionAttribute(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Shared Sub Register(ByVal t As Type)
        ' Runs when the assembly is registered for COM, with the type being registered as the
        ' argument. All registry work is left to ComRegistration.
        ComRegistration.RegisterControl(t)
    End Sub
    ''' <summary>
    ''' This function is required for UnRegistration of the .dll
    ''' </summary>
    ''' <param name="t">Type</param>
    ''' <remarks></remarks>
    <ComUnregisterFunctionAttribute(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Shared Sub Unregister(ByVal t As Type)
        ' Counterpart of Register, called with the same type when the assembly is unregistered.
        ComRegistration.UnregisterControl(t)
    End Sub
#End Region

#Region "Private Member(s)"

#End Region

#Region "Public Member(s)"
    ' Define the events we can fire to our container.
    Public Delegate Sub ClickEventHandler()
    Public Delegate Sub DblClickEventHandler()
    ''' <summary>
    ''' Both handler delegates take no arguments, so COM clients get no sender or EventArgs and only
    ''' learn that a click happened.
    ''' </summary>
    Public Event Click As ClickEventHandler
    Public Event DblClick As DblClickEventHandler
    ''' <summary>
    ''' Turns the Windows Forms Click of this control into the COM-visible Click event. The
    ''' double-click handler below does the same for DblClick.
    ''' </summary>
    Private Sub CalteLin_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    Private Sub CalteLin_DoubleClick(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

    ''' <summary>
    ''' Shadows declares a new public member on this class, so it appears on the generated COM
    ''' interface. The value is still read from and stored in the base control.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' Converts between an Integer OLE color and System.Drawing.Color on every get and set, so COM
    ''' hosts can pass colors as integers. Nothing is cached here.
    ''' </summary>
    Public Shadows Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property
    ''' <summary>
    ''' Same Integer OLE color conversion as ForegroundColor, applied to BackColor.
    ''' </summary>
    Public Shadows Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns Nothing, and the setter always clears the base image, so the
    ''' property can never hold an image. A non-Nothing value also shows an information message box
    ''' before it is discarded.
    ''' </summary>
    Public Overrides Property BackgroundImage() As Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal value As Drawing.Image)
            If Not value Is Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Adds no behavior of its own: the call goes straight to the base Refresh.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub
#End Region

#Region "Focus Handling Code"
    'This code is necessary since otherwise if the user selects some text in a text
    'box and then clicks on/tabs past the UserControl focus will be stolen from it
    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

    ''' <summary>
    ''' Immediate callers of this override must hold unmanaged-code permission.
    ''' </summary>
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Message 7 raises Enter before the base processing runs, so Enter fires even when the
        ' host gives focus to the control directly.
        If m.Msg = 7 Then
            Me.OnEnter(New EventArgs())
        ElseIf m.Msg = 528 AndAlso (m.WParam.ToInt64() = 513 OrElse m.WParam.ToInt64() = 516) Then
            ' This branch runs for message 528 when WParam is 513 or 516. Enter is raised only if
            ' focus is not already inside this control or one of its children, so clicks inside an
            ' already focused control do not raise it again.
            If Not ContainsFocus Then
                Me.OnEnter(New EventArgs())
            End If
        ElseIf m.Msg = 2 Then
            ' Message 2 disposes the control unless disposal is already done or under way. This
            ' stops a repeated message, or a re-entrant call during Dispose, from disposing twice.
            If Not IsDisposed AndAlso Not Disposing Then
                Dispose()
            End If
        End If

        ' Every message, including the ones handled above, still reaches the base WndProc
        ' afterwards.
        MyBase.WndProc(m)
    End Sub

    Private Sub CalteLin_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ' Each child control added is passed to WireUpHandlers together with ValidationHandler, so
        ' the child's focus changes can drive this control's Leave and validation logic.
        ActiveXControlHelpers.WireUpHandlers(e.Control, New EventHandler(AddressOf ValidationHandler))
    End Sub

    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Acts only once focus has left the whole control. While any child still has focus,
        ' nothing is raised.
        If Not ContainsFocus Then
            Me.OnLeave(e)

            ' When CausesValidation is False, Leave is still raised but Validating and Validated
            ' are skipped.
            If CausesValidation Then
                Dim cancelEventArgs = New CancelEventArgs()
                Me.OnValidating(cancelEventArgs)

                ' If Validating is cancelled and there is an active child, focus goes back to that
                ' child and Validated is not raised. If Cancel is True but ActiveControl is
                ' Nothing, control still falls through to Validated.
                If cancelEventArgs.Cancel AndAlso ActiveControl IsNot Nothing Then
                    ActiveControl.Focus()
                Else
                    Me.OnValidated(e)
                End If
            End If
        End If
    End Sub
#End Region


    Public Event TerminalListChanged()
    Public Event StatusChanged()

    ''' <summary>
    ''' The String argument from VbaControl1 is dropped. COM clients only learn that the list
    ''' changed and can call getTerminalList to read it.
    ''' </summary>
    Private Sub VbaControl1_TerminalListChanged(ByVal param As String) Handles VbaControl1.TerminalListChanged
        RaiseEvent TerminalListChanged()
    End Sub
    Private Sub VbaControl1_StatusChanged(ByVal param As String) Handles VbaControl1.StatusChanged
        RaiseEvent StatusChanged()
    End Sub

    ''' <summary>
    ''' From here on, each method passes its arguments straight to VbaControl1 and returns the
    ''' result unchanged. Request objects are not inspected here.
    ''' </summary>
    Public Function createobject(ByVal className As String) As Object
        Return VbaControl1.createobject(className)
    End Function

    Public Function sendPrivifenTransListing(ByVal myRequest As Object) As Object
        Return VbaControl1.sendPrivifenTransListing(myRequest)
    End Function

    Public Function sendAllMerchantList(ByVal myRequest As Object) As Object
        Return VbaControl1.sendAllMerchantList(myRequest)
    End Function

    Public Function sendAllProviderList(ByVal myRequest As Object) As Object
        Return VbaControl1.sendAllProviderList(myRequest)
    End Function

    ''' <summary>
    ''' The public name differs from the VbaControl1 method it calls, sendAllItemList.
    ''' </summary>
    Public Function sendAllItemListRequest(ByVal myRequest As Object) As Object
        Return VbaControl1.sendAllItemList(myRequest)
    End Function

    Public Function sendAllItemResponseCodeList(ByVal myRequest As Object) As Object
        Return VbaControl1.sendAllItemResponseCodeList(myRequest)
    End Function

    Public Function sendAllTransCodeListResponse(ByVal myRequest As Object) As Object
        Return VbaControl1.sendAllTransCodeListResponse(myRequest)
    End Function

    Public Function sendCardRead(ByVal myRequest As Object) As Object
        Return VbaControl1.sendCardRead(myRequest)
    End Function

    Public Function sendCardList(ByVal myRequest As Object) As Object
        Return VbaControl1.sendCardList(myRequest)
    End Function

    Public Function sendClaimRequest(ByVal myRequest As Object) As Object
        Return VbaControl1.sendClaimRequest(myRequest)
    End Function

    Public Function sendClaimPharmRequest(ByVal myRequest As Object) As Object
        Return VbaControl1.sendClaimPharmRequest(myRequest)
    End Function

    Public Function sendClaimCancelRequest(ByVal myRequest As Object) As Object
        Return VbaControl1.sendClaimCancelRequest(myRequest)
    End Function

    Public Function sendEftposDeposit(ByVal myRequest As Object) As Object
        Return VbaControl1.sendEftposDeposit(myRequest)
    End Function

    ''' <summary>
    ''' The public name differs from the VbaControl1 method it calls, sendEftposTransListing.
    ''' </summary>
    Public Function sendEftposTransListingRequest(ByVal myRequest As Object) As Object
        Return VbaControl1.sendEftposTransListing(myRequest)
    End Function

    Public Function sendPrivifenTotals(ByVal myRequest As Object) As Object
        Return VbaControl1.sendPrivifenTotals(myRequest)
    End Function

    Public Function sendMedicareClaimRequest(ByVal myRequest As Object) As Object
        Return VbaControl1.sendMedicareClaimRequest(myRequest)
    End Function

    Public Function sendMedicareMerchantList(ByVal myRequest As Object) As Object
        Return VbaControl1.sendMedicareMerchantList(myRequest)
    End Function

    Public Function sendMerchantList(ByVal myRequest As Object) As Object
        Return VbaControl1.sendMerchantList(myRequest)
    End Function

    Public Function sendPrintLastReceipt(ByVal myRequest As Object) As Object
        Return VbaControl1.sendPrintLastReceipt(myRequest)
    End Function

    Public Function sendQuoteRequest(ByVal myRequest As Object) As Object
        Return VbaControl1.sendQuoteRequest(myRequest)
    End Function

    Public Function sendQuotePharmRequest(ByVal myRequest As Object) As Object
        Return VbaControl1.sendQuotePharmRequest(myRequest)
    End Function

    Public Function sendRefund(ByVal myRequest As Object) As Object
        Return VbaControl1.sendRefund(myRequest)
    End Function

    Public Function sendSaleCashout(ByVal myRequest As Object) As Object
        Return VbaControl1.sendSaleCashout(myRequest)
    End Function

    Public Function sendSettlement(ByVal terminal As String, ByVal myRequest As Object) As Object
        Return VbaControl1.sendSettlement(myRequest)
    End Function

    Public Sub DisplayStatusWindow(ByVal openForm As Boolean)
        ' The openForm flag is passed through as given. Whether the window opens or closes is
        ' decided by VbaControl1.
        VbaControl1.DisplayStatusWindow(openForm)
    End Sub

    Public Function sendSale(ByVal myRequest As Object) As Object
        Return VbaControl1.sendSale(myRequest)
    End Function

    Public Sub startServerListenThread()
        ' Starts the listen thread on VbaControl1. Nothing here checks whether it has already been
        ' started.
        VbaControl1.StartServerListenThread()
    End Sub

    Public Function getTerminalList() As Object
        Return VbaControl1.getTerminalList()
    End Function

    Public Function getTerminalListById() As Object
        Return VbaControl1.getTerminalListById()
    End Function

    Public Function sendTerminalTest(ByVal terminal As String) As Object
        Return VbaControl1.sendTerminalTest(terminal.ToString())
    End Function
End Class
