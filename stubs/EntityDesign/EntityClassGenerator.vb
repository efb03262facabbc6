' Stands in for EntityClassGenerator and its event arguments from the .NET Framework's
' System.Data.Entity.Design: generates the entity container and entity types of a CSDL schema,
' with only the members that the generators call.
Namespace Global.System.Data.Entity.Design

    Public Enum LanguageOption
        GenerateCSharpCode
        GenerateVBCode
    End Enum

    Public Class TypeGeneratedEventArgs
        Inherits EventArgs

        Friend Sub New(typeSource As MetadataItem)
            Me.TypeSource = typeSource
        End Sub

        Public ReadOnly Property TypeSource As MetadataItem
        Public ReadOnly Property AdditionalAttributes As New List(Of CodeAttributeDeclaration)
    End Class

    Public Class PropertyGeneratedEventArgs
        Inherits EventArgs

        Friend Sub New(propertySource As MetadataItem)
            Me.PropertySource = propertySource
        End Sub

        Public ReadOnly Property PropertySource As MetadataItem
        Public ReadOnly Property AdditionalAttributes As New List(Of CodeAttributeDeclaration)
    End Class

    Public Class EntityClassGenerator
        Private Shared ReadOnly Edm As XNamespace = "http://schemas.microsoft.com/ado/2006/04/edm"
        ' EDM primitive types whose CLR type has the same name in namespace System.
        Private Shared ReadOnly SystemTypes As String() = {"Boolean", "Byte", "DateTime", "DateTimeOffset", "Decimal", "Double", "Guid", "Int16", "Int32", "Int64", "SByte", "Single", "String"}

        Private ReadOnly language As LanguageOption

        Public Event OnTypeGenerated As EventHandler(Of TypeGeneratedEventArgs)
        Public Event OnPropertyGenerated As EventHandler(Of PropertyGeneratedEventArgs)

        Public Sub New(languageOption As LanguageOption)
            language = languageOption
        End Sub

        ''' <summary>
        ''' Writes the classes of the CSDL schema that the reader holds and returns the schema
        ''' errors; an element in error is left out and the rest is still written.
        ''' </summary>
        Public Function GenerateCode(sourceEdmSchema As XmlReader, target As TextWriter) As IList(Of EdmSchemaError)
            Dim errors As New List(Of EdmSchemaError)
            Dim schema As XElement = XElement.Load(sourceEdmSchema, LoadOptions.SetLineInfo)
            Dim code As New CodeNamespace()
            For Each name As String In {"System", "System.Data.Objects", "System.Data.Objects.DataClasses", "System.Runtime.Serialization"}
                code.Imports.Add(New CodeNamespaceImport(name))
            Next

            For Each container As XElement In schema.Elements(Edm + "EntityContainer")
                Dim context As New CodeTypeDeclaration(container.@Name)
                context.BaseTypes.Add("ObjectContext")
                Dim constructor As New CodeConstructor With {.Attributes = MemberAttributes.Public}
                constructor.Parameters.Add(New CodeParameterDeclarationExpression(GetType(String), "connectionString"))
                constructor.BaseConstructorArgs.Add(New CodeArgumentReferenceExpression("connectionString"))
                constructor.BaseConstructorArgs.Add(New CodePrimitiveExpression(container.@Name))
                context.Members.Add(constructor)
                For Each entitySet As XElement In container.Elements(Edm + "EntitySet")
                    Dim entityType As New CodeTypeReference(entitySet.@EntityType.Split("."c).Last())
                    Dim query As New CodeMemberProperty With {.Name = entitySet.@Name, .Attributes = MemberAttributes.Public Or MemberAttributes.Final, .HasSet = False}
                    query.Type = New CodeTypeReference("ObjectQuery", entityType)
                    query.GetStatements.Add(New CodeMethodReturnStatement(New CodeMethodInvokeExpression(New CodeMethodReferenceExpression(New CodeBaseReferenceExpression(), "CreateQuery", entityType), New CodePrimitiveExpression("[" & entitySet.@Name & "]"))))
                    context.Members.Add(query)
                Next
                AddTypeAttributes(context, container)
                code.Types.Add(context)
            Next

            For Each entity As XElement In schema.Elements(Edm + "EntityType")
                Dim type As New CodeTypeDeclaration(entity.@Name)
                type.BaseTypes.Add("EntityObject")
                type.CustomAttributes.Add(New CodeAttributeDeclaration("Serializable"))
                type.CustomAttributes.Add(New CodeAttributeDeclaration("DataContractAttribute"))
                type.CustomAttributes.Add(New CodeAttributeDeclaration("EdmEntityTypeAttribute", New CodeAttributeArgument("NamespaceName", New CodePrimitiveExpression(schema.@Namespace)), New CodeAttributeArgument("Name", New CodePrimitiveExpression(entity.@Name))))
                Dim keys = entity.Elements(Edm + "Key").Elements(Edm + "PropertyRef").Select(Function(key) key.@Name).ToList()
                If Not entity.Elements(Edm + "Key").Any() Then
                    errors.Add(New EdmSchemaError("EntityType '" & entity.@Name & "' has no key defined.", entity, EdmSchemaErrorSeverity.Warning))
                End If

                For Each element As XElement In entity.Elements(Edm + "Property")
                    Dim clrType As Type = GetClrType(element.@Type)
                    If clrType Is Nothing Then
                        errors.Add(New EdmSchemaError("The type '" & element.@Type & "' of property '" & element.@Name & "' is not an EDM primitive type.", element, EdmSchemaErrorSeverity.Error))
                        Continue For
                    End If
                    Dim isNullable As Boolean = element.@Nullable <> "false"
                    If isNullable AndAlso clrType.IsValueType Then
                        clrType = GetType(Nullable(Of )).MakeGenericType(clrType)
                    End If

                    Dim field As New CodeFieldReferenceExpression(New CodeThisReferenceExpression(), "_" & element.@Name)
                    type.Members.Add(New CodeMemberField(clrType, field.FieldName))
                    Dim member As New CodeMemberProperty With {.Name = element.@Name, .Type = New CodeTypeReference(clrType), .Attributes = MemberAttributes.Public Or MemberAttributes.Final}
                    member.GetStatements.Add(New CodeMethodReturnStatement(field))
                    member.SetStatements.Add(New CodeAssignStatement(field, New CodePropertySetValueReferenceExpression()))

                    Dim scalar As New CodeAttributeDeclaration("EdmScalarPropertyAttribute")
                    If keys.Contains(element.@Name) Then
                        scalar.Arguments.Add(New CodeAttributeArgument("EntityKeyProperty", New CodePrimitiveExpression(True)))
                    End If
                    If Not isNullable Then
                        scalar.Arguments.Add(New CodeAttributeArgument("IsNullable", New CodePrimitiveExpression(False)))
                    End If
                    member.CustomAttributes.Add(scalar)
                    member.CustomAttributes.Add(New CodeAttributeDeclaration("DataMemberAttribute"))
                    Dim args As New PropertyGeneratedEventArgs(New MetadataItem(element))
                    RaiseEvent OnPropertyGenerated(Me, args)
                    member.CustomAttributes.AddRange(args.AdditionalAttributes.ToArray())
                    type.Members.Add(member)
                Next
                AddTypeAttributes(type, entity)
                code.Types.Add(type)
            Next

            Dim unit As New CodeCompileUnit()
            unit.Namespaces.Add(code)
            Using provider As CodeDomProvider = If(language = LanguageOption.GenerateVBCode, CType(New VBCodeProvider(), CodeDomProvider), New CSharpCodeProvider())
                provider.GenerateCodeFromCompileUnit(unit, target, New CodeGeneratorOptions())
            End Using
            Return errors
        End Function

        Private Sub AddTypeAttributes(type As CodeTypeDeclaration, element As XElement)
            Dim args As New TypeGeneratedEventArgs(New MetadataItem(element))
            RaiseEvent OnTypeGenerated(Me, args)
            type.CustomAttributes.AddRange(args.AdditionalAttributes.ToArray())
        End Sub

        Private Shared Function GetClrType(edmType As String) As Type
            Select Case edmType
                Case "Binary"
                    Return GetType(Byte())
                Case "Time"
                    Return GetType(TimeSpan)
            End Select
            Return If(SystemTypes.Contains(edmType), Type.GetType("System." & edmType), Nothing)
        End Function
    End Class
End Namespace
