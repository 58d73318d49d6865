' The example host: does a COM host's part for CalteLin and no more. It puts the control on its
' form, handles its events, calls it, and prints each result. Arguments name=value fill the sale.
Module Program
    ''' <summary>
    ''' WithEvents binds the Handles clauses below to whatever object is assigned to this field, so
    ''' they start firing once Main assigns it.
    ''' </summary>
    Private WithEvents control As CalteLin.CalteLin

    Sub Main(ByVal args As String())
        Dim form As New Form With {.Text = "CalteLin example host"}
        control = New CalteLin.CalteLin()
        form.Controls.Add(control)
        ' The calls wait for Shown so that they reach a control already placed on a visible form;
        ' terminal results come later through the TerminalListChanged handler, not from this
        ' block.
        AddHandler form.Shown,
            Sub()
                control.DisplayStatusWindow(True)
                control.startServerListenThread()
                Dim request = control.createobject("System.Collections.Hashtable")
                For Each argument In args
                    ' Each argument must contain "="; the limit of 2 keeps later signs in the
                    ' value, so "note=a=b" sets note to "a=b", while an argument with none leaves
                    ' parts(1) out of range and throws.
                    Dim parts = argument.Split({"="c}, 2)
                    request(parts(0)) = parts(1)
                Next
                Console.WriteLine("sendSale: " & Describe(control.sendSale(request)))
            End Sub
        Application.Run(form)
    End Sub

    Private Function Describe(ByVal value As Object) As String
        Dim entries = TryCast(value, IDictionary)
        If entries Is Nothing Then Return Convert.ToString(value)
        ' Nested dictionaries are written out recursively, e.g. {Call=sendSale,
        ' Request={Amount=10.00}, Approved=False}, in the dictionary's own enumeration order.
        Return "{" & String.Join(", ", entries.Keys.Cast(Of Object).Select(Function(key) key & "=" & Describe(entries(key)))) & "}"
    End Function

    Private Sub control_TerminalListChanged() Handles control.TerminalListChanged
        Dim terminals As String() = control.getTerminalList()
        Console.WriteLine("getTerminalList: " & String.Join(", ", terminals))
        Console.WriteLine("getTerminalListById: " & String.Join(", ", CType(control.getTerminalListById(), String())))
        ' Only the first listed name is tested.
        If terminals.Length > 0 Then Console.WriteLine("sendTerminalTest: " & Describe(control.sendTerminalTest(terminals(0))))
    End Sub

    Private Sub control_StatusChanged() Handles control.StatusChanged
        Console.WriteLine("StatusChanged")
    End Sub
End Module
