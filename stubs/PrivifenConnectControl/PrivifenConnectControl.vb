' STAND-IN, not the real PrivifenConnectControl: the outside control that talks to payment and
' health-claim terminals is not to be had here, so this plain stand-in lets CalteLin's code run. No
' device or payment service is behind it: it approves nothing, and each answer is made from what it
' is given. Its terminals come from the setting PRIVIFEN_TERMINALS (environment), "name:id,name:id".
Public Class PrivifenConnectControl
    Inherits UserControl

    Public Event TerminalListChanged(ByVal param As String)
    Public Event StatusChanged(ByVal param As String)

    Private terminalNames As New List(Of String)
    Private terminalIds As New List(Of String)
    Private lastStatus As String = ""
    Private statusWindow As Form
    Private statusLabel As Label

    Public Function createobject(ByVal className As String) As Object
        Dim found = AppDomain.CurrentDomain.GetAssemblies().
            Select(Function(assembly) assembly.GetType(className, False, True)).
            FirstOrDefault(Function(type) type IsNot Nothing)
        If found Is Nothing Then Throw New ArgumentException("No class named " & className & " is loaded.", NameOf(className))
        Return Activator.CreateInstance(found)
    End Function

    Private Sub ShowStatus(ByVal status As String)
        lastStatus = status
        If statusWindow IsNot Nothing Then statusLabel.Text = status
        RaiseEvent StatusChanged(status)
    End Sub

    ' Every send call answers the same way: the call that served it, the request given, not approved.
    Private Function Answer(ByVal myRequest As Object, <Runtime.CompilerServices.CallerMemberName> Optional ByVal callName As String = Nothing) As Object
        ShowStatus(callName & ": not approved, no terminal behind the stand-in")
        Return New Hashtable From {{"Call", callName}, {"Request", myRequest}, {"Approved", False}}
    End Function

    Public Sub DisplayStatusWindow(ByVal openForm As Boolean)
        If Not openForm Then
            If statusWindow IsNot Nothing Then statusWindow.Close()
        ElseIf statusWindow Is Nothing Then
            statusLabel = New Label With {.Dock = DockStyle.Fill, .Text = lastStatus}
            statusWindow = New Form With {.Text = "Status", .ClientSize = New Size(320, 60)}
            statusWindow.Controls.Add(statusLabel)
            AddHandler statusWindow.FormClosed, Sub() statusWindow = Nothing
            statusWindow.Show()
        End If
    End Sub

    Public Sub StartServerListenThread()
        Dim listener As New Threading.Thread(
            Sub()
                Dim names As New List(Of String), ids As New List(Of String)
                For Each entry In If(Environment.GetEnvironmentVariable("PRIVIFEN_TERMINALS"), "").Split(","c)
                    Dim parts = entry.Split(":"c)
                    If parts.Length = 2 Then
                        names.Add(parts(0).Trim())
                        ids.Add(parts(1).Trim())
                    End If
                Next
                BeginInvoke(New MethodInvoker(
                    Sub()
                        terminalNames = names
                        terminalIds = ids
                        RaiseEvent TerminalListChanged(String.Join(",", names))
                    End Sub))
            End Sub) With {.IsBackground = True}
        listener.Start()
    End Sub

    Public Function getTerminalList() As Object
        Return terminalNames.ToArray()
    End Function

    Public Function getTerminalListById() As Object
        Return terminalIds.ToArray()
    End Function

    Public Function sendTerminalTest(ByVal terminal As String) As Object
        Dim index = terminalNames.IndexOf(terminal)
        If index < 0 Then index = terminalIds.IndexOf(terminal)
        Dim result = If(index < 0, "Terminal " & terminal & " not found",
            "Terminal " & terminalNames(index) & " (" & terminalIds(index) & "): test not run, no device behind the stand-in")
        ShowStatus(result)
        Return result
    End Function

    Public Function sendSale(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendRefund(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendSaleCashout(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendEftposDeposit(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendSettlement(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendCardRead(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendPrintLastReceipt(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendClaimRequest(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendClaimPharmRequest(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendClaimCancelRequest(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendMedicareClaimRequest(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendQuoteRequest(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendQuotePharmRequest(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendPrivifenTransListing(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendEftposTransListing(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendPrivifenTotals(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendAllMerchantList(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendAllProviderList(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendAllItemList(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendAllItemResponseCodeList(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendAllTransCodeListResponse(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendMedicareMerchantList(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendMerchantList(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function

    Public Function sendCardList(ByVal myRequest As Object) As Object
        Return Answer(myRequest)
    End Function
End Class
