Option Strict On
Option Explicit On
Option Infer On

Imports Belritro.simplebim.Developer.Core.Math.LinearAlgebra
Imports Belritro.simplebim.Developer.Core.Math.LinearAlgebra.Old
Imports Belritro.simplebim.Developer.Core.Math.Optics.Old
Imports sbim = Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace DataModel

    Partial Public NotInheritable Class Model
        Implements IDisposable, ReferenceGeometry.IWithAppearance3D, IComparable(Of Model)

#Region " EVENTS "

        ''' <summary>
        ''' Declared Friend, so only code inside this assembly can attach handlers to these
        ''' notifications; each event uses its own delegate type, which fixes the arguments a
        ''' handler must accept.
        ''' </summary>
        Friend Event InternalNotification5 As InternalNotification5EventHandler
        Friend Event InternalNotification6 As InternalNotification6EventHandler
        Friend Event InternalNotification7 As InternalNotification7EventHandler
        ''' <summary>
        ''' Like the three events above, this can be raised only from code in the Model class, since
        ''' Visual Basic allows RaiseEvent only within the declaring type.
        ''' </summary>
        Friend Event InternalNotification8 As InternalNotification8EventHandler

#End Region

    End Class

End Namespace
