Namespace Identification

    ''' <summary>
    ''' Identifikační klíč uzlu (vrcholu).
    ''' </summary>
    Public Structure Geometry3DNodeKey
        Implements IIdentificationKey

        ''' <summary>
        ''' The single readonly field makes the key immutable, so its hash stays fixed while the key
        ''' is used in a dictionary or set.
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
        Public ReadOnly Property Value As Integer Implements IIdentificationKey.Value
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' Mění se na <see langword="False"/> pokud je instance struktury inicializovaná bez specifikace hodnoty  klíče (klíč odkazuje na neplatný objekt).
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean Implements IIdentificationKey.IsValid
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
        Overrides Function GetHashCode() As Integer Implements IIdentificationKey.GetHashCode
            ' Equal keys give equal hashes, and a key hashes the same as the plain Integer it is
            ' equal to.
            Return _value
        End Function

        ''' <summary>
        ''' Testuje, zda je tento objekt ekvivalentní s daným objektem.
        ''' </summary>
        ''' <param name="obj">Objekt který je porovnáván s tímto objektem.</param>
        Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            ' The checks run in a different order from the sibling key types, but the results
            ' match: Nothing and foreign types give False, while a boxed Integer or a key compares
            ' by number.
            If obj Is Nothing Then
                Return False
            ElseIf Not TypeOf obj Is Geometry3DNodeKey Then
                If TypeOf obj Is Integer Then
                    ' A key holding 5 equals a boxed 5.
                    Return CInt(obj) = Value
                Else
                    Return False
                End If
            Else
                Dim k As Geometry3DNodeKey = CType(obj, Geometry3DNodeKey)
                Return k.Value = Value
            End If
        End Function

        ''' <summary>
        ''' Testuje, zda jsou 2 objekty je stejné hodnoty.
        ''' </summary>
        ''' <param name="left">Levý objekt operátoru.</param>
        ''' <param name="right">Pravý objekt operátoru.</param>
        Overloads Shared Operator =(ByVal left As Geometry3DNodeKey, ByVal right As Geometry3DNodeKey) As Boolean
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
        Overloads Shared Operator <>(ByVal left As Geometry3DNodeKey, ByVal right As Geometry3DNodeKey) As Boolean
            ' Defined through = so that the two operators always agree.
            Return Not left = right
        End Operator

        ''' <summary>
        ''' Testuje, zda je tento objekt ekvivalentní s daným objektem.
        ''' </summary>
        ''' <param name="obj">Objekt který je porovnáván s tímto objektem.</param>
        Overloads Function Equals(ByVal obj As Geometry3DNodeKey) As Boolean
            Return Value = obj.Value
        End Function

        ''' <summary>
        ''' Vrací hodnotu objektu ve formě textu.
        ''' </summary>
        Overrides Function ToString() As String
            ' Only the bare number is returned, so key 42 gives "42".
            Return _value.ToString()
        End Function

#End Region

    End Structure

End Namespace
