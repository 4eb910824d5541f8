' Stand-in for the CAD host's application and document API (SolidWorks.Interop.sldworks), with
' only the members that the add-in calls. A document is a plain text file, one record a line,
' fields split by tabs:
'   configuration <name> <parent, empty for none> <comment> <description>
'   property <configuration, empty for the document's own> <name> <type number> <value>
'   designtable
' A property line comes after the line of its configuration; lines of other kinds are skipped.
' The first configuration is the active one when the file is opened.
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    Public Class SldWorks
        Private ReadOnly revision As String
        ' Open documents, the active one last.
        Private ReadOnly documents As New List(Of ModelDoc2)
        ' Menu items by document type and menu name.
        Private ReadOnly menus As New Dictionary(Of String, List(Of String))

        Public Sub New(revision As String)
            Me.revision = revision
        End Sub

        ''' <summary>
        ''' Setting this has no effect in this stub. In the host it shows or hides the application
        ''' window.
        ''' </summary>
        Public Property Visible As Boolean

        ''' <summary>The object handed to SetAddinCallbackInfo; menu callbacks are its methods.</summary>
        Public ReadOnly Property CallbackObject As Object

        Public ReadOnly Property ActiveDoc As Object
            Get
                Return documents.LastOrDefault()
            End Get
        End Property

        Public Function RevisionNumber() As String
            Return revision
        End Function

        ''' <summary>
        ''' Type and Options are ignored in this stub, so any existing file loads in the text format
        ''' whatever type is asked for. The host uses the type to open the document as a part or an
        ''' assembly.
        ''' </summary>
        Public Function OpenDoc6(FileName As String, Type As Integer, Options As Integer, Configuration As String, ByRef Errors As Integer, ByRef Warnings As Integer) As ModelDoc2
            Dim fullPath = Path.GetFullPath(FileName)
            Dim doc = documents.FirstOrDefault(Function(d) d.GetPathName = fullPath)
            If doc Is Nothing Then
                If Not File.Exists(fullPath) Then
                    Errors = 2 ' swFileNotFoundError
                    Return Nothing
                End If
                doc = ModelDoc2.Load(fullPath)
            End If
            documents.Remove(doc)
            documents.Add(doc)
            doc.ActiveConfiguration = If(doc.GetConfigurationByName(Configuration), doc.ActiveConfiguration)
            Errors = 0
            Warnings = 0
            Return doc
        End Function

        Public Sub CloseDoc(Name As String)
            documents.RemoveAll(Function(d) d.GetTitle = Name)
        End Sub

        ''' <summary>
        ''' ModuleHandle and Cookie are ignored, and True is always returned in this stub. The host
        ''' uses them to identify the add-in whose callbacks it calls.
        ''' </summary>
        Public Function SetAddinCallbackInfo(ModuleHandle As Integer, AddinCallbacks As Object, Cookie As Integer) As Boolean
            _CallbackObject = AddinCallbacks
            Return True
        End Function

        Friend Function MenuItems(DocType As Integer, MenuName As String) As List(Of String)
            Dim key = DocType & "@" & MenuName
            If Not menus.ContainsKey(key) Then menus(key) = New List(Of String)
            Return menus(key)
        End Function

        ''' <summary>MenuItem is "item@menu"; an empty item only makes the menu.</summary>
        Public Function AddMenuItem3(DocType As Integer, Cookie As Integer, MenuItem As String, Position As Integer, MenuCallback As String, MenuEnableMethod As String, HintString As String, BitmapFileName As String) As Boolean
            ' Only the item text is kept. The callback, enable method, hint and bitmap are
            ' ignored, so a click runs nothing, whereas in the host a click calls MenuCallback.
            ' Callbacks run here only by name through CallbackObject.
            Dim at = MenuItem.IndexOf("@"c)
            Dim items = MenuItems(DocType, MenuItem.Substring(at + 1))
            If at > 0 Then items.Insert(If(Position >= 0 AndAlso Position <= items.Count, Position, items.Count), MenuItem.Substring(0, at))
            Return True
        End Function

        Public Function AddMenuItem4(DocType As Integer, Cookie As Integer, MenuItem As String, Position As Integer, MenuCallback As String, MenuEnableMethod As String, HintString As String, BitmapFileName As String) As Boolean
            Return AddMenuItem3(DocType, Cookie, MenuItem, Position, MenuCallback, MenuEnableMethod, HintString, BitmapFileName)
        End Function

        Public Function RemoveMenu(DocType As Integer, MenuItemString As String, CallbackFcnAndModule As String) As Boolean
            Dim at = MenuItemString.IndexOf("@"c)
            Return MenuItems(DocType, MenuItemString.Substring(at + 1)).Remove(MenuItemString.Substring(0, at))
        End Function

        Public Function Frame() As Frame
            Return New Frame(Me)
        End Function
    End Class

    Public Class Frame
        Private ReadOnly app As SldWorks

        Friend Sub New(app As SldWorks)
            Me.app = app
        End Sub

        Public Function GetSubMenuCount(DocType As Integer, MenuName As String) As Integer
            Return app.MenuItems(DocType, MenuName).Count
        End Function

        Public Function GetSubMenus(DocType As Integer, MenuName As String) As Object
            Return app.MenuItems(DocType, MenuName).ToArray()
        End Function
    End Class

    Public Class ModelDoc2
        Private filePath As String
        Friend ReadOnly Configurations As New List(Of Configuration)
        Friend ActiveConfiguration As Configuration
        Friend DesignTable As Boolean
        Friend ReadOnly OwnProperties As New CustomPropertyManager()

        Friend Sub New(filePath As String)
            Me.filePath = filePath
            Extension = New ModelDocExtension(Me)
            ConfigurationManager = New ConfigurationManager(Me)
        End Sub

        Public ReadOnly Property Extension As ModelDocExtension
        Public ReadOnly Property ConfigurationManager As ConfigurationManager
        ''' <summary>Set by Lock and cleared by UnLock.</summary>
        Public ReadOnly Property IsLocked As Boolean

        Friend Shared Function Load(filePath As String) As ModelDoc2
            Dim doc As New ModelDoc2(filePath)
            Dim parentNames As New Dictionary(Of Configuration, String)
            For Each line In File.ReadAllLines(filePath)
                Dim f = (line & vbTab & vbTab & vbTab & vbTab).Split(ControlChars.Tab)
                Select Case f(0)
                    Case "configuration"
                        Dim config As New Configuration(f(1)) With {.Comment = f(3), .Description = f(4)}
                        doc.Configurations.Add(config)
                        parentNames(config) = f(2)
                    Case "property"
                        doc.Extension.CustomPropertyManager(f(1)).Add3(f(2), CInt(f(3)), f(4), swCustomPropertyAddOption_e.swCustomPropertyDeleteAndAdd)
                    Case "designtable"
                        doc.DesignTable = True
                End Select
            Next
            For Each pair In parentNames
                pair.Key.Parent = doc.GetConfigurationByName(pair.Value)
            Next
            doc.ActiveConfiguration = doc.Configurations.FirstOrDefault()
            Return doc
        End Function

        Private Sub Write(filePath As String)
            Dim lines As New List(Of String)
            For Each config In Configurations
                lines.Add(String.Join(vbTab, "configuration", config.Name, config.Parent?.Name, config.Comment, config.Description))
                lines.AddRange(config.CustomPropertyManager.Lines(config.Name))
            Next
            lines.AddRange(OwnProperties.Lines(""))
            If DesignTable Then lines.Add("designtable")
            File.WriteAllLines(filePath, lines)
        End Sub

        Public Function GetTitle() As String
            Return Path.GetFileName(filePath)
        End Function

        Public Function GetPathName() As String
            Return If(filePath, "")
        End Function

        ''' <summary>The document type (swDocumentTypes_e), from the file's extension.</summary>
        Public Shadows Function [GetType]() As Integer
            ' In this stub the type comes only from the extension, so drawings and other files
            ' give swDocNONE. The host reports the document's real type, such as a drawing.
            Select Case Path.GetExtension(GetPathName).ToLowerInvariant()
                Case ".sldprt"
                    Return swDocumentTypes_e.swDocPART
                Case ".sldasm"
                    Return swDocumentTypes_e.swDocASSEMBLY
            End Select
            Return swDocumentTypes_e.swDocNONE
        End Function

        Public Function GetConfigurationNames() As Object
            Return Configurations.Select(Function(c) c.Name).ToArray()
        End Function

        Public Function GetConfigurationCount() As Integer
            Return Configurations.Count
        End Function

        Public Function GetConfigurationByName(Name As String) As Object
            Return Configurations.FirstOrDefault(Function(c) c.Name = Name)
        End Function

        ''' <summary>Deletes the configuration and those derived from it; refuses the active one.</summary>
        Public Function DeleteConfiguration(Name As String) As Boolean
            Dim config As Configuration = GetConfigurationByName(Name)
            If config Is Nothing OrElse ActiveConfiguration.DerivesFrom(config) Then Return False
            Configurations.RemoveAll(Function(c) c.DerivesFrom(config))
            Return True
        End Function

        Public Function GetCustomInfoType3(Configuration As String, FieldName As String) As Integer
            Dim found = Extension.CustomPropertyManager(Configuration)?.Find(FieldName)
            Return If(found Is Nothing, swCustomInfoType_e.swCustomInfoUnknown, CInt(found(1)))
        End Function

        Public Function GetCustomInfoValue(Configuration As String, FieldName As String) As String
            Return If(Extension.CustomPropertyManager(Configuration)?.Find(FieldName)?(2), "")
        End Function

        Public Function CustomInfo2(Configuration As String, FieldName As String) As String
            Return GetCustomInfoValue(Configuration, FieldName)
        End Function

        ''' <summary>With swSaveAsOptions_Copy the document keeps its own path.</summary>
        Public Function SaveAs4(Name As String, Version As Integer, Options As Integer, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
            ' The same text format is written whatever the extension, and Version and the silent
            ' option are ignored. The host picks the saved format from the extension.
            Warnings = 0
            Try
                Write(Path.GetFullPath(Name))
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Errors = 1 ' swGenericSaveError
                Return False
            End Try
            If (Options And swSaveAsOptions_e.swSaveAsOptions_Copy) = 0 Then filePath = Path.GetFullPath(Name)
            Errors = 0
            Return True
        End Function

        Public Function Save3(Options As Integer, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
            Return SaveAs4(filePath, swSaveAsVersion_e.swSaveAsCurrentVersion, Options, Errors, Warnings)
        End Function

        Public Sub Lock()
            _IsLocked = True
        End Sub

        Public Sub UnLock()
            _IsLocked = False
        End Sub
    End Class

    Public Class ModelDocExtension
        Private ReadOnly doc As ModelDoc2

        Friend Sub New(doc As ModelDoc2)
            Me.doc = doc
        End Sub

        ''' <summary>
        ''' Nothing is selected in this stub, and Append, Mark and the coordinates are ignored; it
        ''' only tells whether a configuration of that name exists. The host adds the entity to the
        ''' selection.
        ''' </summary>
        Public Function SelectByID2(Name As String, Type As String, X As Double, Y As Double, Z As Double, Append As Boolean, Mark As Integer, Callout As Object, SelectOption As Integer) As Boolean
            Return Type = "CONFIGURATIONS" AndAlso doc.GetConfigurationByName(Name) IsNot Nothing
        End Function

        ''' <summary>"" gives the document's own properties; Nothing for an unknown configuration.</summary>
        Public Function CustomPropertyManager(ConfigName As String) As CustomPropertyManager
            If ConfigName = "" Then Return doc.OwnProperties
            Return CType(doc.GetConfigurationByName(ConfigName), Configuration)?.CustomPropertyManager
        End Function

        Public Function HasDesignTable() As Boolean
            Return doc.DesignTable
        End Function
    End Class

    Public Class ConfigurationManager
        Private ReadOnly doc As ModelDoc2

        Friend Sub New(doc As ModelDoc2)
            Me.doc = doc
        End Sub

        ''' <summary>The new configuration starts with the active one's properties and becomes active.</summary>
        Public Function AddConfiguration(Name As String, Comment As String, AlternateName As String, Options As Integer, ParentConfigName As String, Description As String) As Configuration
            If doc.GetConfigurationByName(Name) IsNot Nothing Then Return Nothing
            Dim config As New Configuration(Name) With {.Comment = Comment, .Description = Description, .Parent = doc.GetConfigurationByName(ParentConfigName)}
            If doc.ActiveConfiguration IsNot Nothing Then config.CustomPropertyManager.CopyFrom(doc.ActiveConfiguration.CustomPropertyManager)
            doc.Configurations.Add(config)
            doc.ActiveConfiguration = config
            Return config
        End Function
    End Class

    Public Class Configuration
        Friend Parent As Configuration

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Property Name As String
        Public Property Comment As String
        Public Property Description As String
        Public ReadOnly Property CustomPropertyManager As New CustomPropertyManager()

        Public Function GetParent() As Configuration
            Return Parent
        End Function

        Public Function IsDerived() As Boolean
            Return Parent IsNot Nothing
        End Function

        Friend Function DerivesFrom(ancestor As Configuration) As Boolean
            Return Me Is ancestor OrElse (Parent IsNot Nothing AndAlso Parent.DerivesFrom(ancestor))
        End Function
    End Class

    Public Class CustomPropertyManager
        ' Each property is {name, type number, value}, in the order added.
        Private ReadOnly properties As New List(Of String())

        Public ReadOnly Property Count As Integer
            Get
                Return properties.Count
            End Get
        End Property

        ''' <summary>Nothing when there are no properties.</summary>
        Public Function GetNames() As Object
            If properties.Count = 0 Then Return Nothing
            Return properties.Select(Function(p) p(0)).ToArray()
        End Function

        ''' <summary>An existing property is replaced only with swCustomPropertyDeleteAndAdd.</summary>
        Public Function Add3(FieldName As String, FieldType As Integer, FieldValue As String, OverwriteExisting As Integer) As swCustomInfoAddResult_e
            Dim found = Find(FieldName)
            If found IsNot Nothing Then
                If OverwriteExisting <> swCustomPropertyAddOption_e.swCustomPropertyDeleteAndAdd Then Return swCustomInfoAddResult_e.swCustomInfoAddResult_GenericFail
                properties.Remove(found)
            End If
            properties.Add({FieldName, CStr(FieldType), FieldValue})
            Return swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged
        End Function

        ''' <summary>0 when deleted, 1 when there was no such property.</summary>
        Public Function Delete2(FieldName As String) As Integer
            Return If(properties.Remove(Find(FieldName)), 0, 1)
        End Function

        Friend Function Find(FieldName As String) As String()
            Return properties.FirstOrDefault(Function(p) p(0) = FieldName)
        End Function

        Friend Sub CopyFrom(other As CustomPropertyManager)
            properties.AddRange(other.properties.Select(Function(p) CType(p.Clone(), String())))
        End Sub

        Friend Function Lines(configName As String) As IEnumerable(Of String)
            Return properties.Select(Function(p) String.Join(vbTab, "property", configName, p(0), p(1), p(2)))
        End Function
    End Class

    ''' <summary>The selection manager; the add-in only names the type.</summary>
    Public Class SelectionMgr
    End Class

End Namespace
