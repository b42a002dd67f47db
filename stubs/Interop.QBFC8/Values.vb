' Stand-in for the QuickBooks SDK (Interop.QBFC8), which cannot be had here: the value holders
' (leaf fields), lists of strings, references and addresses that requests and responses are made of.
' Every holder remembers whether SetValue was called (IsSet), so the company can tell "not sent" apart
' from an empty value.

''' <summary>What IQBBase.Type returns: the object-type name without the "ot" prefix.</summary>
Public Class ObjectType
    Implements IObjectType

    Private ReadOnly _name As String

    Public Sub New(name As String)
        _name = name
    End Sub

    Public Function GetAsString() As String Implements IObjectType.GetAsString
        Return _name
    End Function
End Class

''' <summary>Base of every request, list and Ret object: carries its type name.</summary>
Public Class QBBase
    Implements IQBBase

    Private ReadOnly _type As ObjectType

    Public Sub New(typeName As String)
        _type = New ObjectType(typeName)
    End Sub

    Public ReadOnly Property Type As IObjectType Implements IQBBase.Type
        Get
            Return _type
        End Get
    End Property
End Class

Public Class QBStringType
    Implements IQBStringType

    Public Value As String = ""
    Public IsSet As Boolean
    ''' <summary>0 means no limit is enforced.</summary>
    Public MaxLength As Integer

    Public Sub New(Optional maxLength As Integer = 0)
        Me.MaxLength = maxLength
    End Sub

    Public Sub SetValue(val As String) Implements IQBStringType.SetValue
        Value = If(val, "")
        IsSet = True
    End Sub

    Public Function GetValue() As String Implements IQBStringType.GetValue
        Return Value
    End Function

    Public Function GetMaxLength() As String Implements IQBStringType.GetMaxLength
        Return CStr(MaxLength)
    End Function
End Class

Public Class QBIDType
    Implements IQBIDType

    Public Value As String = ""
    Public IsSet As Boolean

    Public Sub SetValue(val As String) Implements IQBIDType.SetValue
        Value = If(val, "")
        IsSet = True
    End Sub

    Public Function GetValue() As String Implements IQBIDType.GetValue
        Return Value
    End Function
End Class

Public Class QBDateType
    Implements IQBDateType

    Public Value As Date = Date.MinValue
    Public IsSet As Boolean

    Public Sub SetValue(val As Date) Implements IQBDateType.SetValue
        Value = val
        IsSet = True
    End Sub

    Public Function GetValue() As Date Implements IQBDateType.GetValue
        Return Value
    End Function
End Class

Public Class QBBoolType
    Implements IQBBoolType

    Public Value As Boolean
    Public IsSet As Boolean

    Public Sub SetValue(val As Boolean) Implements IQBBoolType.SetValue
        Value = val
        IsSet = True
    End Sub

    Public Function GetValue() As Boolean Implements IQBBoolType.GetValue
        Return Value
    End Function
End Class

''' <summary>Amounts, prices and quantities: a number.</summary>
Public Class QBNumberType
    Implements IQBAmountType, IQBPriceType, IQBQuanType

    Public Value As Double
    Public IsSet As Boolean

    Public Sub SetValue(val As Double) Implements IQBAmountType.SetValue, IQBPriceType.SetValue, IQBQuanType.SetValue
        Value = val
        IsSet = True
    End Sub

    Public Function GetValue() As Double Implements IQBAmountType.GetValue
        Return Value
    End Function
End Class

Public Class QBTxnDelTypeType
    Implements IQBENTxnDelTypeType

    Public Value As ENTxnDelType
    Public IsSet As Boolean

    Public Sub SetValue(val As ENTxnDelType) Implements IQBENTxnDelTypeType.SetValue
        Value = val
        IsSet = True
    End Sub
End Class

Public Class QBMatchCriterionType
    Implements IQBENMatchCriterionType

    Public Value As ENMatchCriterion
    Public IsSet As Boolean

    Public Sub SetValue(val As ENMatchCriterion) Implements IQBENMatchCriterionType.SetValue
        Value = val
        IsSet = True
    End Sub
End Class

Public Class BSTRList
    Inherits QBBase
    Implements IBSTRList

    Public Items As New List(Of String)

    Public Sub New()
        MyBase.New("BSTRList")
    End Sub

    Public Sub Add(addValue As String) Implements IBSTRList.Add
        Items.Add(addValue)
    End Sub
End Class

''' <summary>A reference to a list element, by FullName or by ListID.</summary>
Public Class QBBaseRef
    Inherits QBBase
    Implements IQBBaseRef

    Private ReadOnly _fullName As New QBStringType
    Private ReadOnly _listID As New QBIDType

    Public Sub New()
        MyBase.New("QBBaseRef")
    End Sub

    ''' <summary>A reference filled in by the company for a response.</summary>
    Public Sub New(fullName As String, listID As String)
        Me.New()
        _fullName.SetValue(fullName)
        _listID.SetValue(listID)
    End Sub

    Public ReadOnly Property FullName As IQBStringType Implements IQBBaseRef.FullName
        Get
            Return _fullName
        End Get
    End Property

    Public ReadOnly Property ListID As IQBIDType Implements IQBBaseRef.ListID
        Get
            Return _listID
        End Get
    End Property

    ''' <summary>True when the caller named something: a ListID, or a non-empty FullName.</summary>
    Public ReadOnly Property IsSet As Boolean
        Get
            Return _listID.IsSet OrElse (_fullName.IsSet AndAlso _fullName.Value <> "")
        End Get
    End Property

    Public ReadOnly Property NameValue As String
        Get
            Return _fullName.Value
        End Get
    End Property

    Public ReadOnly Property IDValue As String
        Get
            Return If(_listID.IsSet, _listID.Value, "")
        End Get
    End Property
End Class

''' <summary>Bill, ship and employee addresses.</summary>
Public Class Address
    Inherits QBBase
    Implements IAddress, IEmployeeAddress

    Public Sub New(typeName As String)
        MyBase.New(typeName)
    End Sub

    Public ReadOnly Property Addr1 As IQBStringType = New QBStringType(41) Implements IAddress.Addr1, IEmployeeAddress.Addr1
    Public ReadOnly Property Addr2 As IQBStringType = New QBStringType(41) Implements IAddress.Addr2, IEmployeeAddress.Addr2
    Public ReadOnly Property Addr3 As IQBStringType = New QBStringType(41) Implements IAddress.Addr3
    Public ReadOnly Property Addr4 As IQBStringType = New QBStringType(41) Implements IAddress.Addr4
    Public ReadOnly Property City As IQBStringType = New QBStringType(31) Implements IAddress.City
    Public ReadOnly Property PostalCode As IQBStringType = New QBStringType(13) Implements IAddress.PostalCode
End Class
