' Provides helpers for ClassificationWriter. One compares three coordinate pairs after converting
' them to metres, two invert affine 4x4 transforms in single and double precision, and two search
' an instance's relations through the IFC engine's SDAI calls for related instances with given
' class names. The inverters treat elements 0-2, 4-6 and 8-10 as the linear block and 12-14 as the
' translation, and they write the result in the same layout. Both searches read a relation
' instance, scan its aggregate, keep members whose named attribute matches, and test class names
' in a second aggregate, returning on the first hit. Every routine is Shared and works only on its
' arguments, so nothing is shared between calls.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports Belritro.simplebim.Developer.Core.Units
Imports FloatMath = Belritro.simplebim.Developer.Core.Math
Imports DoubleMath = Belritro.simplebim.Developer.Core.Math.[Double]

Namespace CubeImport
Partial Friend Class ClassificationWriter

#Region "Private Methods"

    ''' <summary>
    ''' Tests if each pair of values, converted from the length unit of the reference geometry,
    ''' differs by no more than the tolerance
    ''' </summary> 
    ''' <param name="model"></param> 
    ''' <param name="AxisX"></param> 
    ''' <param name="RefDirectionX"></param>
    ''' <param name="AxisY"></param> 
    ''' <param name="RefDirectionY"></param>
    ''' <param name="AxisZ"></param> 
    ''' <param name="RefDirectionZ"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function IsNearReferenceOrigin(
          ByVal model As Model,
          ByVal AxisX As Double,
          ByVal RefDirectionX As Double,
          ByVal AxisY As Double,
          ByVal RefDirectionY As Double,
          ByVal AxisZ As Double,
          ByVal RefDirectionZ As Double) As Boolean

        Dim lengthUnit As LengthUnit

        ' Starts true, so the check passes when the model has no reference geometry or its unit
        ' cannot be converted to metres; each axis can only clear it, never set it back.
        Dim result As Boolean = True
        If Not (model.ReferenceGeometry Is Nothing) Then
            lengthUnit = model.ReferenceGeometry.LengthUnit
            ' The convertibility test does not depend on the axis, so the same check runs before
            ' each of the three axes; when it fails, all three comparisons are skipped and the
            ' result stays True.
            If Not (Belritro.simplebim.Developer.Core.Application.UnitUtility.CanConvertMeasureValue(lengthUnit, New LengthUnit(DimensionalUnitName.Metre))) Then
                'lets continue
            Else
                Dim mv1 As Double = 0
                Dim mv2 As Double = 0
                mv1 = Belritro.simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(AxisX, lengthUnit, _
                               New LengthUnit(DimensionalUnitName.Metre))
                mv2 = Belritro.simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(RefDirectionX, lengthUnit, _
                               New LengthUnit(DimensionalUnitName.Metre))
                ' The threshold applies to values already in metres. With a metre unit, AxisX
                ' 15,000,000 and RefDirectionX 2,000,000 differ by 13,000,000, which exceeds
                ' 10,000,000 and clears the result; any difference up to 10,000,000 leaves it
                ' unchanged.
                If Math.Abs(mv1 - mv2) > 10000000.0 Then
                    result = False
                End If
            End If

            ' Y axis, with the same conversion and threshold as X; a failure here makes the result
            ' false even if X passed.
            If Not (Belritro.simplebim.Developer.Core.Application.UnitUtility.CanConvertMeasureValue(lengthUnit, New LengthUnit(DimensionalUnitName.Metre))) Then
                'lets continue
            Else
                Dim mv1 As Double = 0
                Dim mv2 As Double = 0
                mv1 = Belritro.simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(AxisY, lengthUnit, _
                               New LengthUnit(DimensionalUnitName.Metre))
                mv2 = Belritro.simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(RefDirectionY, lengthUnit, _
                               New LengthUnit(DimensionalUnitName.Metre))
                If Math.Abs(mv1 - mv2) > 10000000.0 Then
                    result = False
                End If
            End If

            ' The Z axis is tested even after X or Y has already failed, but the outcome is still
            ' just the logical AND of the three axis tests.
            If Not (Belritro.simplebim.Developer.Core.Application.UnitUtility.CanConvertMeasureValue(lengthUnit, New LengthUnit(DimensionalUnitName.Metre))) Then
                'lets continue
            Else
                Dim mv1 As Double = 0
                Dim mv2 As Double = 0
                mv1 = Belritro.simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(AxisZ, lengthUnit, _
                               New LengthUnit(DimensionalUnitName.Metre))
                mv2 = Belritro.simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(RefDirectionZ, lengthUnit, _
                               New LengthUnit(DimensionalUnitName.Metre))
                If Math.Abs(mv1 - mv2) > 10000000.0 Then
                    result = False
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Inverts the 3x3 block with the adjugate divided by the determinant, then maps the negated
    ''' translation through that inverse. Input elements 3, 7 and 11 are never read, and the result
    ''' always holds 0 in 3, 7 and 11 and 1 in 15, so any projective part is dropped. Example:
    ''' diagonal 2,2,2 with translation (4,0,0) gives det 8, diagonal 0.5 and translation -4*0.5 =
    ''' -2, so q maps back to 0.5q - 2.
    ''' </summary>
    Private Shared Function InvertTransform(ByVal matrix As FloatMath.Matrix4) As FloatMath.Matrix4
        Dim mat As New FloatMath.Matrix4
        Dim invmat As New FloatMath.Matrix4
        Dim inverse As New FloatMath.Vector3
        Dim translation As New FloatMath.Vector3

        ' Partial products reused by both the determinant and the inverse entries: zaf is m0*m5,
        ' zbg is m1*m6, zac is m2*m4, zcd is m5*m8, zbf is m4*m10 and zce is m6*m9.
        Dim zaf As Single = matrix.Get()(0) * matrix.Get()(5)
        Dim zbg As Single = matrix.Get()(1) * matrix.Get()(6)
        Dim zac As Single = matrix.Get()(2) * matrix.Get()(4)

        Dim zcd As Single = matrix.Get()(5) * matrix.Get()(8)
        Dim zbf As Single = matrix.Get()(4) * matrix.Get()(10)

        Dim zce As Single = matrix.Get()(6) * matrix.Get()(9)

        ' Determinant of the 3x3 block by the rule of Sarrus, three positive diagonal products
        ' minus three negative ones; the identity block gives 1.
        Dim det As Single = zaf * matrix.Get()(10) + zbg * matrix.Get()(8) + zac * matrix.Get()(9) -
                            matrix.Get()(2) * zcd - matrix.Get()(1) * zbf - matrix.Get()(0) * zce

        ' calc the matrix inverse
        If det <> 0 Then
            ' Each entry is a cofactor of the transposed block divided by det, for example entry 0
            ' is (m5*m10 - m6*m9)/det. The test compares exactly with zero, so a nearly singular
            ' block still divides; when det is exactly zero, invmat keeps whatever a new Matrix4
            ' holds.
            invmat.Get()(0) = (matrix.Get()(5) * matrix.Get()(10) - zce) / det
            invmat.Get()(1) = (matrix.Get()(2) * matrix.Get()(9) - matrix.Get()(1) * matrix.Get()(10)) / det
            invmat.Get()(2) = (zbg - matrix.Get()(2) * matrix.Get()(5)) / det
            invmat.Get()(3) = 0
            invmat.Get()(4) = (matrix.Get()(6) * matrix.Get()(8) - zbf) / det
            invmat.Get()(5) = (matrix.Get()(0) * matrix.Get()(10) - matrix.Get()(2) * matrix.Get()(8)) / det
            invmat.Get()(6) = (zac - matrix.Get()(0) * matrix.Get()(6)) / det
            invmat.Get()(7) = 0
            invmat.Get()(8) = (matrix.Get()(4) * matrix.Get()(9) - zcd) / det
            invmat.Get()(9) = (matrix.Get()(1) * matrix.Get()(8) - matrix.Get()(0) * matrix.Get()(9)) / det
            invmat.Get()(10) = (zaf - matrix.Get()(1) * matrix.Get()(4)) / det
            invmat.Get()(11) = 0
            ' Clearing 12-14 makes invmat purely linear, so the +invmat(12..14) terms in the
            ' translation product add nothing when det was nonzero.
            invmat.Get()(12) = 0
            invmat.Get()(13) = 0
            invmat.Get()(14) = 0
            invmat.Get()(15) = 1
        End If

        ' translate inverse
        inverse.mX = -matrix.Get()(12)
        inverse.mY = -matrix.Get()(13)
        inverse.mZ = -matrix.Get()(14)

        ' apply the inverse rotation to the negated translation
        translation.mX = inverse.mX * invmat.Get()(0) + inverse.mY * invmat.Get()(4) + inverse.mZ * invmat.Get()(8) + invmat.Get()(12)
        ' Row-vector convention: the new translation is -t times the inverse block, so a point
        ' moved by the input is moved back by the output. For an identity block with translation
        ' (2,3,4), this gives (-2,-3,-4).
        translation.mY = inverse.mX * invmat.Get()(1) + inverse.mY * invmat.Get()(5) + inverse.mZ * invmat.Get()(9) + invmat.Get()(13)
        translation.mZ = inverse.mX * invmat.Get()(2) + inverse.mY * invmat.Get()(6) + inverse.mZ * invmat.Get()(10) + invmat.Get()(14)

        ' construct destination matrix
        mat.Get()(0) = invmat.Get()(0)
        mat.Get()(1) = invmat.Get()(1)
        mat.Get()(2) = invmat.Get()(2)
        ' Only the linear block and the computed translation are copied; the fixed 0s and the 1 in
        ' element 15 keep the result affine whatever invmat held.
        mat.Get()(3) = 0
        mat.Get()(4) = invmat.Get()(4)
        mat.Get()(5) = invmat.Get()(5)
        mat.Get()(6) = invmat.Get()(6)
        mat.Get()(7) = 0
        mat.Get()(8) = invmat.Get()(8)
        mat.Get()(9) = invmat.Get()(9)
        mat.Get()(10) = invmat.Get()(10)
        mat.Get()(11) = 0
        mat.Get()(12) = translation.mX
        mat.Get()(13) = translation.mY
        mat.Get()(14) = translation.mZ
        mat.Get()(15) = 1
        Return mat
    End Function

    ''' <summary>
    ''' Same algorithm as InvertTransform on DoubleMath types, so the products, the determinant and
    ''' the divisions run in double precision. The exact det &lt;&gt; 0 test, the fixed 0 and 1
    ''' entries and the -t times inverse translation are unchanged.
    ''' </summary>
    Private Shared Function InvertTransformDouble(ByVal matrix As DoubleMath.Matrix4) As DoubleMath.Matrix4
        Dim mat As New DoubleMath.Matrix4
        Dim invmat As New DoubleMath.Matrix4
        Dim inverse As New DoubleMath.Vector3
        Dim translation As New DoubleMath.Vector3

        Dim zaf As Double = matrix.Get()(0) * matrix.Get()(5)
        Dim zbg As Double = matrix.Get()(1) * matrix.Get()(6)
        Dim zac As Double = matrix.Get()(2) * matrix.Get()(4)
        Dim zcd As Double = matrix.Get()(5) * matrix.Get()(8)

        Dim zbf As Double = matrix.Get()(4) * matrix.Get()(10)
        Dim zce As Double = matrix.Get()(6) * matrix.Get()(9)
        Dim det As Double = zaf * matrix.Get()(10) + zbg * matrix.Get()(8) + zac * matrix.Get()(9) -
                            matrix.Get()(2) * zcd - matrix.Get()(1) * zbf - matrix.Get()(0) * zce

        ' calc the matrix inverse
        If det <> 0 Then
            ' When det is zero, this block is skipped and the translation below is computed from
            ' the contents of a freshly constructed DoubleMath.Matrix4.
            invmat.Get()(0) = (matrix.Get()(5) * matrix.Get()(10) - zce) / det
            invmat.Get()(1) = (matrix.Get()(2) * matrix.Get()(9) - matrix.Get()(1) * matrix.Get()(10)) / det
            invmat.Get()(2) = (zbg - matrix.Get()(2) * matrix.Get()(5)) / det
            invmat.Get()(3) = 0
            invmat.Get()(4) = (matrix.Get()(6) * matrix.Get()(8) - zbf) / det
            invmat.Get()(5) = (matrix.Get()(0) * matrix.Get()(10) - matrix.Get()(2) * matrix.Get()(8)) / det
            invmat.Get()(6) = (zac - matrix.Get()(0) * matrix.Get()(6)) / det
            invmat.Get()(7) = 0
            invmat.Get()(8) = (matrix.Get()(4) * matrix.Get()(9) - zcd) / det
            invmat.Get()(9) = (matrix.Get()(1) * matrix.Get()(8) - matrix.Get()(0) * matrix.Get()(9)) / det
            invmat.Get()(10) = (zaf - matrix.Get()(1) * matrix.Get()(4)) / det
            invmat.Get()(11) = 0
            invmat.Get()(12) = 0
            invmat.Get()(13) = 0
            invmat.Get()(14) = 0
            invmat.Get()(15) = 1
        End If

        'translate inverse
        inverse.mX = -matrix.Get()(12)
        inverse.mY = -matrix.Get()(13)
        inverse.mZ = -matrix.Get()(14)

        'apply the inverse rotation to the negated translation
        translation.mX = inverse.mX * invmat.Get()(0) + inverse.mY * invmat.Get()(4) + inverse.mZ * invmat.Get()(8) + invmat.Get()(12)
        ' The same product as the single-precision version; invmat(12..14) are zero whenever det
        ' was nonzero.
        translation.mY = inverse.mX * invmat.Get()(1) + inverse.mY * invmat.Get()(5) + inverse.mZ * invmat.Get()(9) + invmat.Get()(13)
        translation.mZ = inverse.mX * invmat.Get()(2) + inverse.mY * invmat.Get()(6) + inverse.mZ * invmat.Get()(10) + invmat.Get()(14)

        'construct destination matrix
        mat.Get()(0) = invmat.Get()(0)
        mat.Get()(1) = invmat.Get()(1)
        mat.Get()(2) = invmat.Get()(2)
        mat.Get()(3) = 0
        mat.Get()(4) = invmat.Get()(4)
        mat.Get()(5) = invmat.Get()(5)
        mat.Get()(6) = invmat.Get()(6)
        mat.Get()(7) = 0
        mat.Get()(8) = invmat.Get()(8)
        mat.Get()(9) = invmat.Get()(9)
        mat.Get()(10) = invmat.Get()(10)
        mat.Get()(11) = 0
        ' The result's translation is the inverse-mapped negated input translation, in elements
        ' 12-14 like the input's.
        mat.Get()(12) = translation.mX
        mat.Get()(13) = translation.mY
        mat.Get()(14) = translation.mZ
        mat.Get()(15) = 1
        Return mat
    End Function

    ''' <summary>
    ''' Follows the relations of nEntityInstance and tests if a related instance has one of the searched classes
    ''' </summary>
    ''' <param name="nEntityInstance">the ifc file instance</param>
    ''' <param name="bFromCW"></param>
    ''' <param name="model"></param>
    ''' <returns>True if a matching instance was found. False otherwise</returns>
    ''' <remarks></remarks>
    Private Shared Function FindMatchingIfcElement(ByVal nEntityInstance As Long, ByVal bFromCW As Boolean, ByVal model As Model) As Boolean
        ' Walks two levels: the instance attribute named by resource 7646 gives one relation
        ' instance, and that instance's aggregate attribute named by resource 7678 is scanned. A
        ' zero return from sdaiGetAttrBN at either step counts as absence and gives False.
        Dim lRelation As Long = 0
        Dim lPropertySets As Long = 0
        Dim AttributeArray As Long = 0

        If IfcEngine.sdaiGetAttrBN(nEntityInstance, StringResources.StringResources.GetString(7646), IfcEngine.sdaiINSTANCE, lRelation) = 0 Then Return False
        If IfcEngine.sdaiGetAttrBN(lRelation, StringResources.StringResources.GetString(7678), IfcEngine.sdaiAGGR, lPropertySets) = 0 Then Return False
        Dim lAttrSz2 As Long = 0
        ' The member count bounds the zero-based index passed to engiGetAggrElement; an empty
        ' aggregate skips the loop and returns False.
        lAttrSz2 = IfcEngine.sdaiGetMemberCount(lPropertySets)

        Dim lCounter As Long = 0
        While lCounter < lAttrSz2
            ' Declared with = 0 inside the loop, so a member that engiGetAggrElement does not fill
            ' reads as 0 and is skipped instead of reusing the previous handle.
            Dim lDprAggreElem As Long = 0
            IfcEngine.engiGetAggrElement(lPropertySets, lCounter, IfcEngine.sdaiINSTANCE, lDprAggreElem)
            If lDprAggreElem <> 0 Then
                Dim PropertySetAttr As String = ReadNamedAttribute(lDprAggreElem, StringResources.StringResources.GetString(7712), bFromCW)
                ' Null or empty attribute values are skipped. Only the value read is upper-cased;
                ' resource 7764 is compared as stored.
                If Not String.IsNullOrEmpty(PropertySetAttr) AndAlso PropertySetAttr.ToUpper = StringResources.StringResources.GetString(7764) Then
                    ' AttributeArray is reused across outer iterations and is overwritten by each
                    ' successful read; when the read fails, this member is skipped.
                    If IfcEngine.sdaiGetAttrBN(lDprAggreElem, StringResources.StringResources.GetString(7776), IfcEngine.sdaiAGGR, AttributeArray) <> 0 Then
                        Dim ArraySize As Long = 0
                        ArraySize = IfcEngine.sdaiGetMemberCount(AttributeArray)
                        Dim j As Long = 0
                        While j < ArraySize
                            Dim AggrElement As Long = 0
                            IfcEngine.engiGetAggrElement(AttributeArray, j, IfcEngine.sdaiINSTANCE, AggrElement)
                            If AggrElement <> 0 Then
                                Dim lClassInfo As Long = IfcEngine.engiGetInstanceClassInfo(AggrElement)
                                ' Both sides are upper-cased, so the match against resources 7790
                                ' and 7822 ignores case.
                                Dim AttributeName As String = AnsiPointerToString(lClassInfo)
                                If AttributeName.ToUpper = StringResources.StringResources.GetString(7790).ToUpper OrElse _
                                    AttributeName.ToUpper = StringResources.StringResources.GetString(7822).ToUpper Then
                                    ' Returns on the first matching member, so later members and
                                    ' later aggregate entries are not examined.
                                    Return True
                                End If
                            End If
                            j = j + 1
                        End While
                    End If
                End If
            End If
            lCounter = lCounter + 1
        End While
        ' Reached only when no scanned member had either class name.
        Return False
    End Function

    ''' <summary>
    ''' Follows the relations of nEntityInstance and tests if a related instance of the searched class
    ''' references an instance of the second searched class
    ''' </summary>
    ''' <param name="nEntityInstance">the ifc file instance</param>
    ''' <param name="bFromCW"></param>
    ''' <param name="model"></param>
    ''' <returns>True if a matching instance was found. False otherwise</returns>
    ''' <remarks></remarks>
    Private Shared Function FindIfcInstanceByClass(ByVal nEntityInstance As Long, ByVal bFromCW As Boolean, ByVal model As Model) As Boolean
        ' Same two-level walk as FindMatchingIfcElement, with resources 7872 and 7904. A class
        ' match on 8016 is not enough here: that instance must also reference, through the
        ' attribute named by 8050, an instance whose class name matches 8074.
        Dim lRelation As Long = 0
        Dim lPropertySets As Long = 0
        Dim AttributeArray As Long = 0

        If IfcEngine.sdaiGetAttrBN(nEntityInstance, StringResources.StringResources.GetString(7872), IfcEngine.sdaiINSTANCE, lRelation) = 0 Then Return False
        If IfcEngine.sdaiGetAttrBN(lRelation, StringResources.StringResources.GetString(7904), IfcEngine.sdaiAGGR, lPropertySets) = 0 Then Return False
        Dim lAttrSz2 As Long = 0
        lAttrSz2 = IfcEngine.sdaiGetMemberCount(lPropertySets)

        Dim lCounter As Long = 0
        While lCounter < lAttrSz2
            ' Reset to 0 on every pass so an unfilled member is skipped, as in the other search.
            Dim lDprAggreElem As Long = 0
            IfcEngine.engiGetAggrElement(lPropertySets, lCounter, IfcEngine.sdaiINSTANCE, lDprAggreElem)
            If lDprAggreElem <> 0 Then
                Dim PropertySetAttr As String = ReadNamedAttribute(lDprAggreElem, StringResources.StringResources.GetString(7938), bFromCW)
                ' Only members whose attribute from resource 7938 equals resource 7990 have their
                ' 8002 aggregate scanned.
                If Not String.IsNullOrEmpty(PropertySetAttr) AndAlso PropertySetAttr.ToUpper = StringResources.StringResources.GetString(7990) Then
                    If IfcEngine.sdaiGetAttrBN(lDprAggreElem, StringResources.StringResources.GetString(8002), IfcEngine.sdaiAGGR, AttributeArray) <> 0 Then
                        Dim ArraySize As Long = 0
                        ArraySize = IfcEngine.sdaiGetMemberCount(AttributeArray)
                        Dim j As Long = 0
                        While j < ArraySize
                            Dim AggrElement As Long = 0
                            IfcEngine.engiGetAggrElement(AttributeArray, j, IfcEngine.sdaiINSTANCE, AggrElement)
                            If AggrElement <> 0 Then
                                Dim lClassInfo As Long = IfcEngine.engiGetInstanceClassInfo(AggrElement)
                                Dim AttributeName As String = AnsiPointerToString(lClassInfo)
                                ' A member of class 8016 whose 8050 attribute cannot be read, or
                                ' whose target has another class, does not end the search; the
                                ' inner loop moves on to the next member.
                                If AttributeName.ToUpper = StringResources.StringResources.GetString(8016).ToUpper Then
                                    Dim lRelatedInstance As Long = 0
                                    If IfcEngine.sdaiGetAttrBN(AggrElement, StringResources.StringResources.GetString(8050), IfcEngine.sdaiINSTANCE, lRelatedInstance) <> 0 Then
                                        Dim lRelatedClassInfo As Long = IfcEngine.engiGetInstanceClassInfo(lRelatedInstance)
                                        Dim RelatedName As String = AnsiPointerToString(lRelatedClassInfo)
                                        ' Compared case-insensitively, like the first class test;
                                        ' the first member passing both tests returns True at
                                        ' once.
                                        If RelatedName.ToUpper = StringResources.StringResources.GetString(8074).ToUpper Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                            j = j + 1
                        End While
                    End If
                End If
            End If
            lCounter = lCounter + 1
        End While
        ' False when no member passed both class tests, or when the relation or its aggregate
        ' could not be read.
        Return False
    End Function

#End Region

End Class
End Namespace
