Namespace SmartIMSLibrary

    <System.Reflection.Obfuscation(Exclude:=True)> _
    <RemObjects.SDK.RemotableAttribute(ActivatorClass:=GetType(TFileInfo_Activator))> _
    Public Class TFileInfo
        Inherits RemObjects.SDK.Types.ComplexType

        Private __FileName As String
        Private __Size As Integer
        Private __TypeName As String

        <RemObjects.SDK.StreamAsAttribute(RemObjects.SDK.StreamingFormat.AnsiString)> _
        Public Overridable Property FileName() As String
            Get
                Return __FileName
            End Get
            Set(ByVal value As String)
                __FileName = value
                TriggerPropertyChanged("FileName")
            End Set
        End Property

        Public Overridable Property Size() As Integer
            Get
                Return __Size
            End Get
            Set(ByVal value As Integer)
                __Size = value
                TriggerPropertyChanged("Size")
            End Set
        End Property

        <RemObjects.SDK.StreamAsAttribute(RemObjects.SDK.StreamingFormat.AnsiString)> _
        Public Overridable Property TypeName() As String
            Get
                Return __TypeName
            End Get
            Set(ByVal value As String)
                __TypeName = value
                TriggerPropertyChanged("TypeName")
            End Set
        End Property

        Public Overrides Sub ReadComplex(ByVal aSerializer As RemObjects.SDK.Serializer)
            If aSerializer.RecordStrictOrder Then
                FileName = aSerializer.ReadAnsiString("FileName")
                Size = aSerializer.ReadInt32("Size")
                TypeName = aSerializer.ReadAnsiString("TypeName")
            Else
                FileName = aSerializer.ReadAnsiString("FileName")
                Size = aSerializer.ReadInt32("Size")
                TypeName = aSerializer.ReadAnsiString("TypeName")
            End If
        End Sub

        Public Overrides Sub WriteComplex(ByVal aSerializer As RemObjects.SDK.Serializer)
            If aSerializer.RecordStrictOrder Then
                aSerializer.WriteAnsiString("FileName", FileName)
                aSerializer.WriteInt32("Size", Size)
                aSerializer.WriteAnsiString("TypeName", TypeName)
            Else
                aSerializer.WriteAnsiString("FileName", FileName)
                aSerializer.WriteInt32("Size", Size)
                aSerializer.WriteAnsiString("TypeName", TypeName)
            End If
        End Sub
    End Class

    <RemObjects.SDK.ActivatorAttribute()> _
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)> _
    Public Class TFileInfo_Activator
        Inherits RemObjects.SDK.TypeActivator

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function CreateInstance() As Object
            Return New TFileInfo()
        End Function
    End Class

    ' Object used to represent a User.
    ' This object can be augmented with additional information, like pictures, to be shared with other clients.
    <System.Reflection.Obfuscation(Exclude:=True)> _
    <RemObjects.SDK.RemotableAttribute(ActivatorClass:=GetType(TUserInfo_Activator))> _
    Public Class TUserInfo
        Inherits RemObjects.SDK.Types.ComplexType

        Private __UserID As String
        Private __SessionID As String

        ' The Unique ID of the User.
        <RemObjects.SDK.StreamAsAttribute(RemObjects.SDK.StreamingFormat.WideString)> _
        Public Overridable Property UserID() As String
            Get
                Return __UserID
            End Get
            Set(ByVal value As String)
                __UserID = value
                TriggerPropertyChanged("UserID")
            End Set
        End Property

        <RemObjects.SDK.StreamAsAttribute(RemObjects.SDK.StreamingFormat.WideString)> _
        Public Overridable Property SessionID() As String
            Get
                Return __SessionID
            End Get
            Set(ByVal value As String)
                __SessionID = value
                TriggerPropertyChanged("SessionID")
            End Set
        End Property

        Public Overrides Sub ReadComplex(ByVal aSerializer As RemObjects.SDK.Serializer)
            If aSerializer.RecordStrictOrder Then
                UserID = aSerializer.ReadWideString("UserID")
                SessionID = aSerializer.ReadWideString("SessionID")
            Else
                SessionID = aSerializer.ReadWideString("SessionID")
                UserID = aSerializer.ReadWideString("UserID")
            End If
        End Sub

        Public Overrides Sub WriteComplex(ByVal aSerializer As RemObjects.SDK.Serializer)
            If aSerializer.RecordStrictOrder Then
                aSerializer.WriteWideString("UserID", UserID)
                aSerializer.WriteWideString("SessionID", SessionID)
            Else
                aSerializer.WriteWideString("SessionID", SessionID)
                aSerializer.WriteWideString("UserID", UserID)
            End If
        End Sub
    End Class

    <RemObjects.SDK.ActivatorAttribute()> _
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)> _
    Public Class TUserInfo_Activator
        Inherits RemObjects.SDK.TypeActivator

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function CreateInstance() As Object
            Return New TUserInfo()
        End Function
    End Class

End Namespace
