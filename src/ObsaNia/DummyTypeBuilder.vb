''' <summary>
''' Builds a new class at run time with Reflection.Emit and exposes one instance of it. The
''' constructor creates an in-memory dynamic assembly with a GUID-based name, a module and an empty
''' type. AddProperty then gives that type a private backing field, public get and set accessors,
''' and optional Description and Category attributes for each property. Finish creates the type and
''' a single instance of it, after which the default indexed property reads and writes properties by
''' name through late binding. Every property must be added before Finish, because a TypeBuilder
''' cannot be changed once CreateType has run.
''' </summary>
Public Class DummyTypeBuilder

    Private mClassName As String

    Private mAssembly As System.Reflection.Emit.AssemblyBuilder
    Private mModule As System.Reflection.Emit.ModuleBuilder
    Private mType As System.Reflection.Emit.TypeBuilder
    ''' <summary>
    ''' Stays Nothing until Finish runs; both Finish and ObjectProperty use it as the flag that the
    ''' type has been created.
    ''' </summary>
    Private mInstance As Object

    Public Sub New(ByVal ClassName As String)
        mClassName = ClassName
        Dim asmName As New System.Reflection.AssemblyName
        ' The GUID gives each builder's assembly a distinct name, so several builders can coexist
        ' in one AppDomain.
        asmName.Name = "DummyAssembly" & Guid.NewGuid.ToString
        asmName.Version = New Version("1.0.0.0")
        ' Run access keeps the assembly in memory only; it cannot be saved to disk.
        mAssembly = AppDomain.CurrentDomain.DefineDynamicAssembly(asmName, System.Reflection.Emit.AssemblyBuilderAccess.Run)
        mModule = mAssembly.DefineDynamicModule("DummyModule")
        mType = mModule.DefineType(ClassName)
    End Sub

    Public Function Finish() As Object
        ' Later calls return the same object, and CreateType runs only once.
        If mInstance Is Nothing Then
            mType.CreateType()
            ' The instance is created by the type's full name through its parameterless
            ' constructor.
            mInstance = mAssembly.CreateInstance(mType.FullName)
        End If
        Return mInstance
    End Function

    Public Sub AddProperty(ByVal Name As String, ByVal Type As Type, Optional ByVal Desc As String = Nothing, Optional ByVal Category As String = Nothing)

        ' DefineProperty
        Dim objPropertyBuilder As System.Reflection.Emit.PropertyBuilder = mType.DefineProperty(Name, Reflection.PropertyAttributes.None, Type, Nothing)
        ' Nothing skips the attribute, while an empty string still applies it; components that
        ' read component-model attributes, such as a PropertyGrid, show these values.
        If Desc IsNot Nothing Then
            Dim objTypes As Type() = {GetType(System.String)}
            Dim objArgs() As String = {Desc}

            ' Apply the attribute to the property
            Dim objCABuilder As New System.Reflection.Emit.CustomAttributeBuilder(GetType(System.ComponentModel.DescriptionAttribute).GetConstructor(objTypes), objArgs)
            objPropertyBuilder.SetCustomAttribute(objCABuilder)
        End If
        If Category IsNot Nothing Then
            Dim objTypes As Type() = {GetType(System.String)}
            Dim objArgs() As String = {Category}

            ' Apply the attribute to the property
            Dim objCABuilder As New System.Reflection.Emit.CustomAttributeBuilder(GetType(System.ComponentModel.CategoryAttribute).GetConstructor(objTypes), objArgs)
            objPropertyBuilder.SetCustomAttribute(objCABuilder)
        End If

        ' DefineField
        Dim objFieldBuilder As System.Reflection.Emit.FieldBuilder = mType.DefineField(Name, Type, Reflection.FieldAttributes.Private)

        ' DefineMethod - get accessor
        Dim objMethodBuilder As System.Reflection.Emit.MethodBuilder = _
            mType.DefineMethod("get_" & Name, _
                               Reflection.MethodAttributes.Public Or _
                               Reflection.MethodAttributes.SpecialName, _
                               Type, Nothing)
        Dim generatorGet As System.Reflection.Emit.ILGenerator = objMethodBuilder.GetILGenerator
        With generatorGet
            ' The getter loads this (argument 0), reads the field, and passes it through local 0
            ' before returning it, so the local must be declared with the property's type for
            ' Stloc_0 to verify.
            .DeclareLocal(Type)
            .Emit(System.Reflection.Emit.OpCodes.Nop)
            .Emit(System.Reflection.Emit.OpCodes.Ldarg_0)
            .Emit(System.Reflection.Emit.OpCodes.Ldfld, objFieldBuilder)
            .Emit(System.Reflection.Emit.OpCodes.Stloc_0)
            .Emit(System.Reflection.Emit.OpCodes.Ldloc_0)
            .Emit(System.Reflection.Emit.OpCodes.Ret)
        End With

        ' compile
        objPropertyBuilder.SetGetMethod(objMethodBuilder)

        ' DefineMethod - set accessor
        Dim arrTypeParams() As System.Type = {Type}
        ' The setter is an instance method with one parameter of the property's type and no return
        ' value.
        objMethodBuilder = mType.DefineMethod("set_" & Name, _
                                 Reflection.MethodAttributes.Public Or _
                                 Reflection.MethodAttributes.SpecialName, _
                                 Nothing, arrTypeParams)
        Dim generatorSet As System.Reflection.Emit.ILGenerator = objMethodBuilder.GetILGenerator
        With generatorSet
            .Emit(System.Reflection.Emit.OpCodes.Nop)
            .Emit(System.Reflection.Emit.OpCodes.Ldarg_0)
            ' Argument 0 is the instance and argument 1 the new value; Stfld stores the value into
            ' the backing field.
            .Emit(System.Reflection.Emit.OpCodes.Ldarg_1)
            .Emit(System.Reflection.Emit.OpCodes.Stfld, objFieldBuilder)
            .Emit(System.Reflection.Emit.OpCodes.Nop)
            .Emit(System.Reflection.Emit.OpCodes.Ret)
        End With

        ' compile
        objPropertyBuilder.SetSetMethod(objMethodBuilder)

    End Sub

    Default Public Property ObjectProperty(ByVal PropName As String) As Object
        Get
            If mInstance Is Nothing Then
                Throw New ApplicationException("You must call 'Finish' before you can access the object properties.")
            Else
                ' A missing name or a value that cannot be converted to the property's type makes
                ' InvokeMember throw.
                Return mInstance.GetType.InvokeMember(PropName, System.Reflection.BindingFlags.GetProperty, Nothing, mInstance, Nothing)
            End If
        End Get
        Set(ByVal Value As Object)
            If mInstance Is Nothing Then
                Throw New ApplicationException("You must call 'Finish' before you can access the object properties.")
            Else
                Dim parameters() As Object = {Value}
                mInstance.GetType.InvokeMember(PropName, System.Reflection.BindingFlags.SetProperty, Nothing, mInstance, parameters)
            End If
        End Set
    End Property

End Class
