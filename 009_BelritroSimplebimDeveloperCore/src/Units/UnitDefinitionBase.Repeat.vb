Namespace Units
    ''' <summary>
    ''' Equality and hashing are left to each unit through EqualsInternal and GetHashCodeInternal.
    ''' Units that compare equal there must return the same hash code, or dictionary and set lookups
    ''' will miss them.
    ''' </summary>
    Public MustInherit Class UnitDefinitionBase

        ''' <summary>
        ''' UnitSymbol
        ''' </summary>
        ''' <value>The unit symbol.</value>
        Public MustOverride ReadOnly Property UnitSymbol() As String

        ''' <summary>
        ''' GetHashCodeInternal
        ''' </summary>
        ''' <returns>A <see cref="T:System.Int32"></see> - The hashCode of object.</returns>
        Protected MustOverride Function GetHashCodeInternal() As Integer

        ''' <summary>
        ''' EqualsInternal
        ''' </summary>
        ''' <param name="other">The other.</param>
        ''' <returns>A <see cref="T:System.Boolean" />.</returns>
        Protected MustOverride Function EqualsInternal(other As UnitDefinitionBase) As Boolean

        ''' <summary>
        ''' Constructor for derived classes.
        ''' </summary>
        ''' <param name="unitType">The type of the unit.</param>
        Protected Sub New(unitType As UnitType)
            Me._unitType = unitType
        End Sub

        ''' <summary>
        ''' Gets the type of the unit.
        ''' </summary>
        ''' <value>The type of the unit.</value>
        Public ReadOnly Property UnitType() As UnitType
            Get
                Return Me._unitType
            End Get
        End Property

        ''' <summary>
        ''' Serves as the default hash function. 
        ''' </summary>
        ''' <returns>A hash code for the current <see cref="T:System.Object" />.</returns>
        Public Overrides Function GetHashCode() As Integer
            ' UnitType is not mixed in here, so each derived hash has to include it if it should
            ' count.
            Return Me.GetHashCodeInternal()
        End Function

        ''' <summary>
        ''' Implements the ==.
        ''' </summary>
        ''' <param name="left">The left.</param>
        ''' <param name="right">The right.</param>
        ''' <returns>A <see cref="T:System.Boolean" />.</returns>
        Public Shared Operator =(left As UnitDefinitionBase, right As UnitDefinitionBase) As Boolean
            ' Two Nothing operands are equal. Nothing on the left equals only Nothing, so Equals
            ' is never called on a null reference.
            If left Is Nothing Then Return right Is Nothing
            Return left.Equals(right)
        End Operator

        ''' <summary>
        ''' Implements the !=.
        ''' </summary>
        ''' <param name="left">The left.</param>
        ''' <param name="right">The right.</param>
        ''' <returns>A <see cref="T:System.Boolean" />.</returns>
        Public Shared Operator <>(left As UnitDefinitionBase, right As UnitDefinitionBase) As Boolean
            ' Defined through = so both operators always agree, including on Nothing.
            Return Not left = right
        End Operator

        ''' <summary>
        ''' Determines whether the specified <see cref="T:System.Object" /> is equal to this instance.
        ''' </summary>
        ''' <param name="obj">The <see cref="T:System.Object" /> to compare with this instance.</param>
        ''' <returns>A <see cref="T:System.Boolean" />.</returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then Return False
            ' Objects of any other type are unequal instead of failing in the cast below.
            If TypeOf obj IsNot UnitDefinitionBase Then Return False

            Return Me.Equals(CType(obj, UnitDefinitionBase))
        End Function

        ''' <summary>
        ''' Determines whether the specified <see cref="UnitDefinitionBase"/> is equal to this instance.
        ''' </summary>
        ''' <param name="obj">The <see cref="UnitDefinitionBase"/> to compare with this instance.</param>
        ''' <returns><c>true</c> if the specified <see cref="UnitDefinitionBase"/> is equal to this instance; otherwise, <c>false</c>.</returns>
        Public Overloads Function Equals(obj As UnitDefinitionBase) As Boolean
            ' Nothing is never equal to an instance, so EqualsInternal never receives Nothing.
            If obj Is Nothing Then Return False

            Return Me.EqualsInternal(obj)
        End Function

        Private _unitType As UnitType

    End Class
End Namespace
