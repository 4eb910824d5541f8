' Stand-in for the CAD host's side of the add-in: the registration tool, and a host that starts
' the stand-in application with a part open, loads the add-in, runs its menu callbacks by name
' as a menu click does, and unloads it.
'   Host register | unregister
'   Host [--revision N] <part file> [callback ...]
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Module Host
    Const TopMenu As String = "コレクションキットR"

    Function Main(args As String()) As Integer
        Dim addinType = GetType(ZalvaTec.SwAddin)
        If args.Length = 1 AndAlso (args(0) = "register" OrElse args(0) = "unregister") Then
            Dim marker = If(args(0) = "register", GetType(ComRegisterFunctionAttribute), GetType(ComUnregisterFunctionAttribute))
            ' The add-in's method marked for COM registration or unregistration is found by its
            ' attribute and called directly with the add-in's type. The real registration tool
            ' runs that same method while it registers the assembly for COM.
            addinType.GetMethods().First(Function(m) m.IsDefined(marker, False)).Invoke(Nothing, {addinType})
            Dim key = "{" & addinType.GUID.ToString() & "}"
            ShowKey(Registry.LocalMachine, "SOFTWARE\SolidWorks\Addins\" & key)
            ShowKey(Registry.CurrentUser, "Software\SolidWorks\AddInsStartup\" & key)
            Return 0
        End If

        Dim rest = args.ToList()
        Dim revision = "33.0.0"
        If rest.Count >= 2 AndAlso rest(0) = "--revision" Then
            revision = rest(1)
            rest.RemoveRange(0, 2)
        End If
        If rest.Count = 0 Then
            Console.Error.WriteLine("usage: Host register | unregister | [--revision N] <part file> [callback ...]")
            Return 2
        End If

        Dim app As New SldWorks(revision)
        Dim errors, warnings As Integer
        If app.OpenDoc6(rest(0), swDocumentTypes_e.swDocPART, swOpenDocOptions_e.swOpenDocOptions_Silent, "", errors, warnings) Is Nothing Then
            Console.Error.WriteLine("cannot open " & rest(0) & " (error " & errors & ")")
            Return 1
        End If

        Dim addin As New ZalvaTec.SwAddin()
        Dim loaded = addin.ConnectToSW(app, 1)
        Console.WriteLine("revision " & revision & ": the add-in " & If(loaded, "loaded", "did not load"))
        For Each docType In {swDocumentTypes_e.swDocNONE, swDocumentTypes_e.swDocPART}
            For Each item In app.Frame.GetSubMenus(docType, TopMenu)
                Console.WriteLine("menu item (" & docType.ToString() & "): " & item & "@" & TopMenu)
            Next
        Next
        If loaded Then
            For Each callback In rest.Skip(1)
                Console.WriteLine("callback " & callback)
                CallByName(app.CallbackObject, callback, CallType.Method)
            Next
        End If
        addin.DisconnectFromSW()
        Return 0
    End Function

    Sub ShowKey(root As RegistryKey, name As String)
        Dim key = root.OpenSubKey(name)
        If key Is Nothing Then
            Console.WriteLine(root.Name & "\" & name & ": none")
            Return
        End If
        For Each valueName In key.GetValueNames()
            Console.WriteLine(root.Name & "\" & name & ": " & If(valueName = "", "(default)", valueName) & " = " & CStr(key.GetValue(valueName)))
        Next
    End Sub
End Module
