Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>
''' Writes and removes the registry entries by which a COM host (VBA, VB6) lists a class among its
''' ActiveX controls, beside the class entries that regasm writes for its ClassId.
''' </summary>
Friend Module ComRegistration
    ' OLEMISC_RECOMPOSEONRESIZE, _CANTLINKINSIDE, _INSIDEOUT, _ACTIVATEWHENVISIBLE, _SETCLIENTSITEFIRST
    Private Const MiscStatus As Integer = &H1 Or &H10 Or &H80 Or &H100 Or &H20000

    Private Function ClassKeyName(ByVal t As Type) As String
        Return "CLSID\" & t.GUID.ToString("B")
    End Function

    Public Sub RegisterControl(ByVal t As Type)
        Dim typeLib = DirectCast(Attribute.GetCustomAttribute(t.Assembly, GetType(GuidAttribute)), GuidAttribute)
        Dim version = t.Assembly.GetName().Version
        Dim entries As New Dictionary(Of String, String) From {
            {"Control", Nothing},
            {"MiscStatus", MiscStatus.ToString()},
            {"TypeLib", New Guid(typeLib.Value).ToString("B")},
            {"Version", version.Major & "." & version.Minor}}
        For Each entry In entries
            Using key = Registry.ClassesRoot.CreateSubKey(ClassKeyName(t) & "\" & entry.Key)
                If entry.Value IsNot Nothing Then key.SetValue("", entry.Value)
            End Using
        Next
    End Sub

    Public Sub UnregisterControl(ByVal t As Type)
        Registry.ClassesRoot.DeleteSubKeyTree(ClassKeyName(t), False)
    End Sub
End Module
