Namespace Identification

    ''' <summary>
    ''' Identifikační klíč pro model identifikačního schématu
    ''' </summary>
    Public Structure IdentificationSchemaKey
        Implements IComparable(Of IdentificationSchemaKey)

        ''' <summary>
        ''' The single readonly field makes the key immutable, so its hash cannot change while it is
        ''' stored in a dictionary or set.
        ''' </summary>
        Private ReadOnly _value As Integer

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="key">Hodnota klíče</param>
        Sub New(ByVal key As Integer)
            _value = key
        End Sub

#Region " implementace IIdentificationKey "

        ''' <summary>
        ''' Hodnota klíče
        ''' </summary>
        Public ReadOnly Property Value As Integer
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' Mění se na <see langword="False"/> pokud je instance struktury inicializovaná bez specifikace hodnoty  klíče (klíč odkazuje na neplatný objekt).
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                ' A default instance holds 0 and is invalid; negative values are invalid as well.
                Return _value > 0
            End Get
        End Property

#End Region

#Region " Boxing-free override "

        ''' <summary>
        ''' Vrací hashkód objektu.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            ' Equal keys give equal hashes, and a key hashes the same as the plain Integer it is
            ' equal to.
            Return _value
        End Function

        ''' <summary>
        ''' Testuje, zda je tento objekt ekvivalentní s daným objektem.
        ''' </summary>
        ''' <param name="obj">Objekt který je porovnáván s tímto objektem.</param>
        Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            ' A boxed Integer with the same number counts as equal, so a key holding 5 equals 5.
            If TypeOf obj Is Integer Then
                Return CInt(obj) = Value
            ElseIf obj Is Nothing Then
                Return False
            ElseIf TypeOf obj Is IdentificationSchemaKey Then
                Return CType(obj, IdentificationSchemaKey).Value = Value
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Testuje, zda jsou 2 objekty je stejné hodnoty.
        ''' </summary>
        ''' <param name="left">Levý objekt operátoru.</param>
        ''' <param name="right">Pravý objekt operátoru.</param>
        Overloads Shared Operator =(ByVal left As IdentificationSchemaKey, ByVal right As IdentificationSchemaKey) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            Else
                ' The typed Equals overload is chosen here, so the comparison needs no boxing.
                Return left.Equals(right)
            End If
        End Operator

        ''' <summary>
        ''' Testuje, zda jsou 2 objekty je různé hodnoty.
        ''' </summary>
        ''' <param name="left">Levý objekt operátoru.</param>
        ''' <param name="right">Pravý objekt operátoru.</param>
        Overloads Shared Operator <>(ByVal left As IdentificationSchemaKey, ByVal right As IdentificationSchemaKey) As Boolean
            ' Defined through = so that the two operators always agree.
            Return Not left = right
        End Operator

        ''' <summary>
        ''' Testuje, zda je tento objekt ekvivalentní s daným objektem.
        ''' </summary>
        ''' <param name="obj">Objekt který je porovnáván s tímto objektem.</param>
        Overloads Function Equals(ByVal obj As IdentificationSchemaKey) As Boolean
            Return Value = obj.Value
        End Function

#Region " IComparable "

        ''' <inheritdoc/>
        Function CompareTo(ByVal other As IdentificationSchemaKey) As Integer Implements IComparable(Of IdentificationSchemaKey).CompareTo
            ' Integer.CompareTo sorts ascending without subtracting, so no overflow can occur; a
            ' key of 3 sorts before 7, and invalid keys (0 or below) sort before valid ones.
            Return _value.CompareTo(other._value)
        End Function

#End Region

#End Region

    End Structure

End Namespace
