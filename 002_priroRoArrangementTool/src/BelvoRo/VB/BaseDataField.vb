' Declares the abstract accessors for one record's columns, named after the
' System.Data.IDataRecord getters but keyed by column name rather than by ordinal. Each concrete
' reader supplies the conversions, the null test and the type queries.
Namespace BelvoRo.VB

    Public MustInherit Class BaseDataField

        Public MustOverride ReadOnly Property Count As Integer

        Public MustOverride Function IsDBNull(aName As String) As Boolean

        Public MustOverride Function GetString(ByVal aName As String) As String

        Public MustOverride Function GetInt16(ByVal aName As String) As Int16

        Public MustOverride Function GetInt32(ByVal aName As String) As Int32

        Public MustOverride Function GetInt64(ByVal aName As String) As Int64

        Public MustOverride Function GetBoolean(ByVal aName As String) As Boolean

        Public MustOverride Function GetByte(ByVal aName As String) As Byte

        Public MustOverride Function GetChar(ByVal aName As String) As Char

        Public MustOverride Function GetDataTypeName(ByVal aName As String) As String

        Public MustOverride Function GetDateTime(ByVal aName As String) As DateTime

        Public MustOverride Function GetDecimal(ByVal aName As String) As Decimal

        Public MustOverride Function GetDouble(ByVal aName As String) As Double

        Public MustOverride Function GetFieldType(ByVal aName As String) As Type

        Public MustOverride Function GetFloat(ByVal aName As String) As Single

        Public MustOverride Function GetGuid(ByVal aName As String) As Guid

        Public MustOverride Function GetName(ByVal aName As String) As String

        Public MustOverride Function GetValue(ByVal aName As String) As Object

        ''' <summary>
        ''' The only accessor that takes a position rather than a column name.
        ''' </summary>
        Public MustOverride Function GetValue(ByVal aIndex As Integer) As Object

    End Class

End Namespace
