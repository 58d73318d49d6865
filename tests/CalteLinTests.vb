Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit

' Each test holds CalteLin as a COM host does: created, put on a shown form and called.
Public Class CalteLinTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own control
    ''' and forms.
    ''' </summary>
    Private ReadOnly control As New CalteLin.CalteLin()
    Private ReadOnly form As New Form
    ' The host's own window and control, outside CalteLin's form as a COM host's are.
    Private ReadOnly hostForm As New Form
    Private ReadOnly hostBox As New TextBox

    Public Sub New()
        hostForm.Controls.Add(hostBox)
        hostForm.Show()
        form.Controls.Add(control)
        form.Show()
        ' Pumping pending messages once lets both shown forms finish creating and laying out their
        ' windows before any test acts on them.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        hostForm.Close()
    End Sub

    ' Calls a non-public member, as Windows Forms, the window system or regasm would.
    Private Shared Sub CallHidden(ByVal target As Object, ByVal type As Type, ByVal name As String, ByVal ParamArray args As Object())
        ' Pass Nothing as target for a static member; a name that matches no method makes
        ' GetMethod return Nothing, and Invoke on it then throws.
        type.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static).Invoke(target, args)
    End Sub

    Private Sub FindTerminals()
        ' Two name:id pairs, which PrivifenConnectControl's listener thread splits into the names
        ' Front, Back and the ids T1, T2; it reads the variable only when the thread runs, so it
        ' must be set first.
        Environment.SetEnvironmentVariable("PRIVIFEN_TERMINALS", "Front:T1,Back:T2")
        Dim found = False
        ' The handler is attached before the thread starts so an early event is not missed.
        AddHandler control.TerminalListChanged, Sub() found = True
        control.startServerListenThread()
        ' The list arrives through BeginInvoke, so it is delivered only while this loop pumps
        ' messages; the ten-second deadline, polled every 10 ms, turns a lost event into a failed
        ' assert instead of a hang.
        Dim deadline = Date.Now.AddSeconds(10)
        Do Until found OrElse Date.Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(found)
    End Sub

    <Fact>
    Public Sub HostShowsTheTerminalControl()
        ' Single fails unless the control holds exactly one child.
        Dim inner = control.Controls.Cast(Of Control).Single()
        Assert.True(inner.Visible)
        Assert.Contains(inner.Controls.Cast(Of Control), Function(child) child.Text = "VBA" AndAlso child.Visible)
    End Sub

    <Fact>
    Public Sub RegistrationWritesAndRemovesTheControlEntries()
        ' Writing under HKEY_CLASSES_ROOT needs permission to change the registry, so this test
        ' depends on the rights it runs with.
        Dim keyName = "CLSID\{b6ebf8f2-03d3-4d51-82d2-8e8adcf09751}"
        Dim calteLinType = GetType(CalteLin.CalteLin)
        CallHidden(Nothing, calteLinType, "Register", calteLinType)
        Using key = Registry.ClassesRoot.OpenSubKey(keyName)
            Assert.NotNull(key.OpenSubKey("Control"))
            Assert.NotNull(key.OpenSubKey("MiscStatus").GetValue(""))
            ' ComRegistration writes the assembly's Guid with ToString("B"), which gives
            ' lower-case digits in braces, so the comparison is exact.
            Assert.Equal("{3f1e2f4b-b5a4-4e71-a053-ea4efd45914a}", key.OpenSubKey("TypeLib").GetValue(""))
            Dim version = calteLinType.Assembly.GetName().Version
            Assert.Equal(version.Major & "." & version.Minor, key.OpenSubKey("Version").GetValue(""))
        End Using
        CallHidden(Nothing, calteLinType, "Unregister", calteLinType)
        ' Unregister deletes the whole CLSID tree, including the entries regasm wrote, so the key
        ' itself is gone.
        Assert.Null(Registry.ClassesRoot.OpenSubKey(keyName))
    End Sub

    <Fact>
    Public Sub ClickAndDblClickReachTheHost()
        Dim raised As New List(Of String)
        AddHandler control.Click, Sub() raised.Add("Click")
        AddHandler control.DblClick, Sub() raised.Add("DblClick")
        ' OnClick and OnDoubleClick are protected on Control, hence the reflective call; the host
        ' must see the events named Click then DblClick, in that order.
        CallHidden(control, GetType(Control), "OnClick", EventArgs.Empty)
        CallHidden(control, GetType(Control), "OnDoubleClick", EventArgs.Empty)
        Assert.Equal({"Click", "DblClick"}, raised)
    End Sub

    <Fact>
    Public Sub VisibleAndEnabledReachTheControl()
        control.Visible = False
        control.Enabled = False
        ' Reading through Control gives the Windows Forms values, whatever members CalteLin
        ' declares under these names.
        Assert.False(DirectCast(control, Control).Visible)
        Assert.False(DirectCast(control, Control).Enabled)
    End Sub

    <Fact>
    Public Sub ColoursAreOleColours()
        ' An OLE colour is 0x00BBGGRR, so 255 is pure red; ARGB values are compared because Color
        ' equality also compares the colour's name.
        control.ForegroundColor = 255
        Assert.Equal(Color.Red.ToArgb(), control.ForeColor.ToArgb())
        control.BackColor = Color.Blue
        ' Blue, 0x0000FF as RGB, becomes 0xFF0000 in OLE order, which is 16711680.
        Assert.Equal(16711680, control.BackgroundColor)
        ' The high bit marks a system colour; index 15 is KnownColor.Control in
        ' ActiveXControlHelpers' table, and reading it back must give the same OLE value.
        control.BackgroundColor = &H8000000F
        Assert.Equal(SystemColors.Control, control.BackColor)
        Assert.Equal(&H8000000F, control.BackgroundColor)
    End Sub

    <Fact>
    Public Sub BackgroundImageIsRefusedWithAMessage()
        Dim messageShown = False
        ' The assignment below is expected to block on a modal message; this timer ticks inside
        ' that modal loop and closes the newest open form other than the test's own form.
        Dim closer As New Timer With {.Interval = 50, .Enabled = True}
        AddHandler closer.Tick,
            Sub()
                Dim message = Application.OpenForms.Cast(Of Form).Last()
                If message IsNot form Then
                    messageShown = True
                    message.Close()
                End If
            End Sub
        control.BackgroundImage = New Bitmap(1, 1)
        ' Disposing stops the timer from ticking into later tests.
        closer.Dispose()
        Assert.True(messageShown)
        Assert.Null(control.BackgroundImage)
    End Sub

    <Fact>
    Public Sub FocusRaisesEnterAndIsNotTakenBack()
        Dim entered = 0
        AddHandler control.Enter, Sub() entered += 1
        ' Focusing the host box first makes the next Focus a real move into the control, so Enter
        ' is raised.
        hostBox.Focus()
        control.Focus()
        Application.DoEvents()
        Assert.True(control.ContainsFocus)
        Assert.NotEqual(0, entered)
        hostBox.Focus()
        Application.DoEvents()
        Assert.True(hostBox.Focused)
        entered = 0
        ' A message delivered straight to WndProc while the host box holds focus must raise Enter
        ' exactly once.
        CallHidden(control, GetType(CalteLin.CalteLin), "WndProc", Message.Create(control.Handle, 528, New IntPtr(513), IntPtr.Zero))
        Assert.Equal(1, entered)
        ' This message must leave the control disposed.
        CallHidden(control, GetType(CalteLin.CalteLin), "WndProc", Message.Create(control.Handle, 2, IntPtr.Zero, IntPtr.Zero))
        Assert.True(control.IsDisposed)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub LeavingValidatesTheWholeControl(ByVal cancel As Boolean)
        ' Focus starts inside CalteLin so that moving to the host box leaves the control as a
        ' whole.
        control.Controls(0).Focus()
        Application.DoEvents()
        Dim raised As New List(Of String)
        AddHandler control.Leave, Sub() raised.Add("Leave")
        AddHandler control.Validating,
            Sub(sender, e)
                raised.Add("Validating")
                e.Cancel = cancel
            End Sub
        AddHandler control.Validated, Sub() raised.Add("Validated")
        ' Leaving runs Leave then Validating; a cancelled Validating keeps focus inside and raises
        ' no Validated, and the exact lists also check that each event fires once.
        hostBox.Focus()
        Application.DoEvents()
        If cancel Then
            Assert.Equal({"Leave", "Validating"}, raised)
            Assert.True(control.ContainsFocus)
        Else
            Assert.Equal({"Leave", "Validating", "Validated"}, raised)
            Assert.True(hostBox.Focused)
        End If
    End Sub

    <Fact>
    Public Sub TerminalsAreFoundAndListed()
        FindTerminals()
        ' Names and ids keep the variable's order, so equal positions belong to one terminal.
        Assert.Equal({"Front", "Back"}, DirectCast(control.getTerminalList(), String()))
        Assert.Equal({"T1", "T2"}, DirectCast(control.getTerminalListById(), String()))
    End Sub

    <Fact>
    Public Sub TerminalTestAnswersForListedTerminalsOnly()
        FindTerminals()
        ' T2 is not a name, so the lookup falls back to ids and finds position 1, Back; T3 matches
        ' neither list.
        Assert.Contains("Back (T2)", CStr(control.sendTerminalTest("T2")))
        Assert.Contains("T3 not found", CStr(control.sendTerminalTest("T3")))
        Assert.Throws(Of NullReferenceException)(Function() control.sendTerminalTest(Nothing))
    End Sub

    <Fact>
    Public Sub CreateObjectMakesTheClassNamed()
        ' createobject searches every loaded assembly, ignoring case; Using disposes the control
        ' it makes.
        Using made = DirectCast(control.createobject("CalteLin.CalteLin"), CalteLin.CalteLin)
        End Using
        ' An unknown class name throws ArgumentException, and the message names the class.
        Dim failure = Assert.Throws(Of ArgumentException)(Function() control.createobject("No.Such.Request"))
        Assert.Contains("No.Such.Request", failure.Message)
    End Sub

    <Theory>
    <InlineData("sendSale")>
    <InlineData("sendRefund")>
    <InlineData("sendSaleCashout")>
    <InlineData("sendEftposDeposit")>
    <InlineData("sendSettlement")>
    <InlineData("sendCardRead")>
    <InlineData("sendPrintLastReceipt")>
    <InlineData("sendClaimRequest")>
    <InlineData("sendClaimPharmRequest")>
    <InlineData("sendClaimCancelRequest")>
    <InlineData("sendMedicareClaimRequest")>
    <InlineData("sendQuoteRequest")>
    <InlineData("sendQuotePharmRequest")>
    <InlineData("sendPrivifenTransListing")>
    <InlineData("sendEftposTransListingRequest", "sendEftposTransListing")>
    <InlineData("sendPrivifenTotals")>
    <InlineData("sendAllMerchantList")>
    <InlineData("sendAllProviderList")>
    <InlineData("sendAllItemListRequest", "sendAllItemList")>
    <InlineData("sendAllItemResponseCodeList")>
    <InlineData("sendAllTransCodeListResponse")>
    <InlineData("sendMedicareMerchantList")>
    <InlineData("sendMerchantList")>
    <InlineData("sendCardList")>
    Public Sub EachSendReachesItsInnerCall(ByVal outer As String, Optional ByVal inner As String = Nothing)
        Dim statusChanged = False
        AddHandler control.StatusChanged, Sub() statusChanged = True
        Dim request = control.createobject("System.Collections.Hashtable")
        request("Amount") = "10.00"
        ' sendSettlement takes a terminal before the request; CallByName binds each method by name
        ' at run time.
        Dim args = If(outer = "sendSettlement", {"T1", request}, {request})
        Dim response = CallByName(control, outer, CallType.Method, args)
        ' Where the outer name differs, the answer's Call holds the inner method name, which
        ' Answer gets through CallerMemberName.
        Assert.Equal(If(inner, outer), response("Call"))
        ' Same checks that the very request object comes back inside the answer, not a copy.
        Assert.Same(request, response("Request"))
        ' Answer calls ShowStatus, which raises StatusChanged.
        Assert.True(statusChanged)
    End Sub

    <Fact>
    Public Sub StatusWindowOpensAndCloses()
        ' The count is relative because the test's two forms are already open.
        Dim before = Application.OpenForms.Count
        control.DisplayStatusWindow(True)
        Assert.Equal(before + 1, Application.OpenForms.Count)
        ' Closing the window removes it from OpenForms, and its FormClosed handler clears the
        ' field so a later call can open a new one.
        control.DisplayStatusWindow(False)
        Assert.Equal(before, Application.OpenForms.Count)
    End Sub
End Class
