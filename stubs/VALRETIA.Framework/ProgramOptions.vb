' Stand-in for the maker's options store VALRETIA.Framework.Config.ProgramOptions, which can't be
' had. Only the members that the parts call.
'
' It keeps option objects in XML files: a global file (GlobalFileName) shared by all users and a
' private file (<PrivatePath>\<name>.xml) per user. The root element <Options> holds one element per
' registered object, named by the class's XmlRoot name or else its class name; in it, one element
' per public read/write property, written by XmlSerializer (enums by name); as XmlSerializer does
' for a whole object, a value equal to the property's DefaultValue is left out. Reading fills the
' registered objects in place; an element or property missing from the file leaves its value.

Namespace VALRETIA.Framework.Config

    Public Class ProgramOptions

        Public Enum OptTypeGlobal
            VALRETIA_Tools
        End Enum

        Public Enum OptTypePrivate
            VALRETIATool
        End Enum

        Private ReadOnly _Name As String
        Private ReadOnly _GlobalOptions As New List(Of Object)
        Private ReadOnly _PrivateOptions As New List(Of Object)

        Public Property GlobalOptType As OptTypeGlobal
        Public Property PrivateOptType As OptTypePrivate
        Public Property GlobalFileName As String = ""
        Public Property PrivatePath As String = ""
        ''' <summary>Why the last global read or write failed; "" when it did not.</summary>
        Public Property GlobalError As String = ""
        Public Property GlobalInitialized As Boolean
        Public Property PrivateInitialized As Boolean

        Public Sub New(ByVal Name As String)
            _Name = Name
        End Sub

        Public ReadOnly Property PrivateFileName As String
            Get
                Return Path.Combine(PrivatePath, _Name & ".xml")
            End Get
        End Property

        Public Sub AddGlobalOption(ByVal opt As Object)
            _GlobalOptions.Add(opt)
        End Sub

        Public Sub RemoveGlobalOption(ByVal opt As Object)
            _GlobalOptions.Remove(opt)
        End Sub

        Public Sub AddPrivateOption(ByVal opt As Object)
            _PrivateOptions.Add(opt)
        End Sub

        Public Sub RemovePrivateOption(ByVal opt As Object)
            _PrivateOptions.Remove(opt)
        End Sub

        Public Function GetGlobalOptionByType(ByVal t As Type) As Object
            Return _GlobalOptions.Find(Function(o) o.GetType() Is t)
        End Function

        ''' <summary>
        ''' Writes the global objects to GlobalFileName when Overwrite is set or the file is missing,
        ''' then reads them from it. Returns False with GlobalError set when either fails.
        ''' </summary>
        Public Function InitializeGlobal(ByVal Overwrite As Boolean) As Boolean
            GlobalError = ""
            If Overwrite OrElse Not File.Exists(GlobalFileName) Then GlobalError = WriteFile(GlobalFileName, _GlobalOptions)
            If GlobalError = "" Then GlobalError = ReadFile(GlobalFileName, _GlobalOptions)
            GlobalInitialized = (GlobalError = "")
            Return GlobalInitialized
        End Function

        ''' <summary>Creates the private file from the current values when it is missing.</summary>
        Public Sub InitializePrivate()
            If Not File.Exists(PrivateFileName) Then WriteFile(PrivateFileName, _PrivateOptions)
            PrivateInitialized = File.Exists(PrivateFileName)
        End Sub

        ''' <summary>Reads the private objects; PrivateInitialized tells whether that worked.</summary>
        Public Sub ReadUserChanges()
            PrivateInitialized = (ReadFile(PrivateFileName, _PrivateOptions) = "")
        End Sub

        Public Sub SaveUserChanges()
            WriteFile(PrivateFileName, _PrivateOptions)
        End Sub

        Private Shared Function ElementName(ByVal t As Type) As String
            Dim root As XmlRootAttribute = CType(Attribute.GetCustomAttribute(t, GetType(XmlRootAttribute)), XmlRootAttribute)
            If root IsNot Nothing AndAlso root.ElementName <> "" Then Return root.ElementName
            Return t.Name
        End Function

        Private Shared Iterator Function OptionProperties(ByVal t As Type) As IEnumerable(Of PropertyInfo)
            For Each p As PropertyInfo In t.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso
                    Not p.IsDefined(GetType(XmlIgnoreAttribute), True) Then Yield p
            Next
        End Function

        Private Shared ReadOnly _Serializers As New Dictionary(Of String, XmlSerializer)

        Private Shared Function SerializerFor(ByVal p As PropertyInfo) As XmlSerializer
            Dim key As String = p.PropertyType.AssemblyQualifiedName & "|" & p.Name
            SyncLock _Serializers
                If Not _Serializers.ContainsKey(key) Then _Serializers(key) = New XmlSerializer(p.PropertyType, New XmlRootAttribute(p.Name))
                Return _Serializers(key)
            End SyncLock
        End Function

        Private Shared Function WriteFile(ByVal FileName As String, ByVal Options As List(Of Object)) As String
            Try
                Dim doc As New XmlDocument
                Dim root As XmlElement = doc.AppendChild(doc.CreateElement("Options"))
                For Each opt As Object In Options
                    Dim elem As XmlElement = root.AppendChild(doc.CreateElement(ElementName(opt.GetType())))
                    For Each p As PropertyInfo In OptionProperties(opt.GetType())
                        Dim DefaultOfProperty As ComponentModel.DefaultValueAttribute = CType(Attribute.GetCustomAttribute(p, GetType(ComponentModel.DefaultValueAttribute)), ComponentModel.DefaultValueAttribute)
                        If DefaultOfProperty IsNot Nothing AndAlso Object.Equals(DefaultOfProperty.Value, p.GetValue(opt, Nothing)) Then Continue For
                        Dim part As New XmlDocument
                        Using w As New StringWriter
                            SerializerFor(p).Serialize(w, p.GetValue(opt, Nothing))
                            part.LoadXml(w.ToString())
                        End Using
                        elem.AppendChild(doc.ImportNode(part.DocumentElement, True))
                    Next
                Next
                Dim folder As String = Path.GetDirectoryName(FileName)
                If folder <> "" Then Directory.CreateDirectory(folder)
                doc.Save(FileName)
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Private Shared Function ReadFile(ByVal FileName As String, ByVal Options As List(Of Object)) As String
            Try
                Dim doc As New XmlDocument
                doc.Load(FileName)
                For Each opt As Object In Options
                    Dim elem As XmlElement = doc.DocumentElement(ElementName(opt.GetType()))
                    If elem Is Nothing Then Continue For
                    For Each p As PropertyInfo In OptionProperties(opt.GetType())
                        Dim child As XmlElement = elem(p.Name)
                        If child IsNot Nothing Then p.SetValue(opt, SerializerFor(p).Deserialize(New XmlNodeReader(child)), Nothing)
                    Next
                Next
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class

End Namespace
