Imports System.Runtime.InteropServices

<ComVisible(False)> _
Partial Public Class VBAControl

    ''' <summary>
    ''' Not visible to COM; hosts reach this control through the CalteLin wrapper.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

End Class
