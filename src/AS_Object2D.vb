''' <summary>
''' Provides base classes for drawable objects. AS_Object2D is the flat variant, and AS_Object3D
''' adds a coordinate system, colour bytes, position and assembly numbers and annotation flags. Both
''' keep bounding shapes and a texture number in their own fields. Line attributes (floor, layer,
''' width, colour, visibility) are read and written in the shared AS_ModelSpace.Entities row at
''' index ID, so ID must point at a valid row before SetProperties, GetPropertiesEx or
''' SetPropertiesEx is called. AS_Object3D also has its own IsVisible, Layer, Geschoss,
''' StrichStaerke and StrichFarbe properties, but the PropertiesEx methods never touch them, so
''' these stay independent of the entity row.
''' </summary>
Public Class AS_Object2D
    ''' <summary>
    ''' ID indexes AS_ModelSpace.Entities, and it starts at 0 until a caller or subclass assigns it.
    ''' </summary>
    Public ID As Integer = 0
    Private _EbenenIndex As Integer = 0
    ''' <summary>
    ''' Each instance starts with its own empty bounding box, 2D box and beam, so the getters never
    ''' return Nothing unless a caller sets it.
    ''' </summary>
    Private _BoundingBox As AS_BoundingBox = New AS_BoundingBox
    Private _BoundingBox2d As AS_BoundingBox2d = New AS_BoundingBox2d
    Private _BoundingBeam As AS_BoundingBeam = New AS_BoundingBeam
    Private _TextureNr As Integer = 0

    Public Property EbenenIndex() As Integer
        Get
            Return _EbenenIndex
        End Get
        Set(ByVal value As Integer)
            _EbenenIndex = value
        End Set
    End Property

    Public Property BoundingBox() As AS_BoundingBox
        Get
            Return _BoundingBox
        End Get
        Set(ByVal value As AS_BoundingBox)
            _BoundingBox = value
        End Set
    End Property
    Public Property BoundingBox2d() As AS_BoundingBox2d
        Get
            Return _BoundingBox2d
        End Get
        Set(ByVal value As AS_BoundingBox2d)
            _BoundingBox2d = value
        End Set
    End Property

    Public Property BoundingBeam() As AS_BoundingBeam
        Get
            Return _BoundingBeam
        End Get
        Set(ByVal value As AS_BoundingBeam)
            _BoundingBeam = value
        End Set
    End Property


    Public Property TextureNr As Integer
        Get
            Return _TextureNr
        End Get
        Set(ByVal value As Integer)
            _TextureNr = value
        End Set
    End Property

    Sub New()
    End Sub
    Sub New(pEbenenIndex As Integer)
        _EbenenIndex = pEbenenIndex
    End Sub

    ''' <summary>
    ''' Copies six attributes from pProp into the entity row at ID, overwriting what the row held.
    ''' Nothing on the object itself changes.
    ''' </summary>
    Public Sub SetProperties(pProp As AS_FunktionsManger.AS_GraphicProperties2)
        AS_ModelSpace.Entities(ID).Geschoss = pProp.Geschoss
        AS_ModelSpace.Entities(ID).Layer = pProp.LayerID
        AS_ModelSpace.Entities(ID).LineWidth = pProp.LineWidth
        AS_ModelSpace.Entities(ID).LineStiple = pProp.LineStiple
        AS_ModelSpace.Entities(ID).LineQbColor = pProp.LineQbColor
        AS_ModelSpace.Entities(ID).IsVisible = pProp.IsVisible
    End Sub
End Class

''' <summary>
''' Serves as the base for 3D objects such as AS_Line3D. Colour bytes, texture, position and
''' assembly numbers, annotation flags and description are stored on the instance. The PropertiesEx
''' methods move those values together with selected entity-row attributes.
''' </summary>
Public Class AS_Object3D
    ''' <summary>
    ''' The same indexing rule as AS_Object2D.ID applies: every Entities access in this class and
    ''' its subclasses uses this value.
    ''' </summary>
    Public ID As Integer = 0
    Private _Koordinaten As AS_CoordinatenSystem = New AS_CoordinatenSystem
    Private _BoundingBox As AS_BoundingBox = New AS_BoundingBox
    Private _BoundingBox2d As AS_BoundingBox2d = New AS_BoundingBox2d
    Private _BoundingBeam As AS_BoundingBeam = New AS_BoundingBeam
    ''' <summary>
    ''' These five fields are exposed only through their own properties. GetPropertiesEx and
    ''' SetPropertiesEx use the Entities row instead, so setting Layer here does not change the
    ''' exported layer.
    ''' </summary>
    Private _IsVisible As Boolean = False
    Private _Layer As Integer = 0
    Private _Geschoss As Integer = 0
    Private _StrichStaerke As Integer = 0
    Private _StrichFarbe As Integer = 0
    Private _PosNr As Integer = 0
    Private _BaugruppeNr As Integer = 0
    ''' <summary>
    ''' CStr(0) makes the default description the string "0" rather than an empty string.
    ''' </summary>
    Private _Description As String = CStr(0)
    Private _IsVisPosNr As Boolean = False
    Private _IsVisBaugruppeNr As Boolean = False
    Private _IsVisDim As Boolean = False
    Private _IsVisDim2 As Boolean = False

    Private _TextureNr As Integer = 0
    ''' <summary>
    ''' The public colour bytes are filled by Mathe.GetRGB in AS_Line3D and by SetPropertiesEx,
    ''' which sets only Red, Green and Blue and leaves Alpha as is.
    ''' </summary>
    Public Red As Byte = 0
    Public Green As Byte = 0
    Public Blue As Byte = 0
    Public Alpha As Byte = 0

    Public CncTyp As Byte = 0


    Public Property IsVisible() As Boolean
        Get
            Return _IsVisible
        End Get
        Set(ByVal value As Boolean)
            _IsVisible = value
        End Set
    End Property

    Public Property Layer() As Integer
        Get
            Return _Layer
        End Get
        Set(ByVal value As Integer)
            _Layer = value
        End Set
    End Property

    Public Property StrichStaerke() As Integer
        Get
            Return _StrichStaerke
        End Get
        Set(ByVal value As Integer)
            _StrichStaerke = value
        End Set
    End Property

    Public Property StrichFarbe() As Integer
        Get
            Return _StrichFarbe
        End Get
        Set(ByVal value As Integer)
            _StrichFarbe = value
        End Set
    End Property


    Public Property Geschoss() As Integer
        Get
            Return _Geschoss
        End Get
        Set(ByVal value As Integer)
            _Geschoss = value
        End Set
    End Property

    Public Property BoundingBox() As AS_BoundingBox
        Get
            Return _BoundingBox
        End Get
        Set(ByVal value As AS_BoundingBox)
            _BoundingBox = value
        End Set
    End Property

    Public Property IsVisPosNr() As Boolean
        Get
            Return _IsVisPosNr
        End Get
        Set(ByVal value As Boolean)
            _IsVisPosNr = value
        End Set
    End Property

    Public Property IsVisBaugruppeNr() As Boolean
        Get
            Return _IsVisBaugruppeNr
        End Get
        Set(ByVal value As Boolean)
            _IsVisBaugruppeNr = value
        End Set
    End Property
    Public Property IsVisDim() As Boolean
        Get
            Return _IsVisDim
        End Get
        Set(ByVal value As Boolean)
            _IsVisDim = value
        End Set
    End Property
    Public Property IsVisDim2() As Boolean
        Get
            Return _IsVisDim2
        End Get
        Set(ByVal value As Boolean)
            _IsVisDim2 = value
        End Set
    End Property


    Public Property PosNr() As Integer
        Get
            Return _PosNr
        End Get
        Set(ByVal value As Integer)
            _PosNr = value
        End Set
    End Property

    Public Property BaugruppeNr() As Integer
        Get
            Return _BaugruppeNr
        End Get
        Set(ByVal value As Integer)
            _BaugruppeNr = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Property Koordinaten() As AS_CoordinatenSystem
        Get
            Return _Koordinaten
        End Get
        Set(ByVal value As AS_CoordinatenSystem)
            _Koordinaten = value
        End Set
    End Property
    Public Property BoundingBox2d() As AS_BoundingBox2d
        Get
            Return _BoundingBox2d
        End Get
        Set(ByVal value As AS_BoundingBox2d)
            _BoundingBox2d = value
        End Set
    End Property

    Public Property BoundingBeam() As AS_BoundingBeam
        Get
            Return _BoundingBeam
        End Get
        Set(ByVal value As AS_BoundingBeam)
            _BoundingBeam = value
        End Set
    End Property


    ''' <summary>
    ''' TextureIndex is backed by _TextureNr, the same field that GetPropertiesEx and
    ''' SetPropertiesEx copy.
    ''' </summary>
    Public Property TextureIndex As Integer
        Get
            Return _TextureNr
        End Get
        Set(ByVal value As Integer)
            _TextureNr = value
        End Set
    End Property


    Sub New()
    End Sub

    ''' <summary>
    ''' Builds the object's coordinate system from an origin and two axis vectors. The bounding
    ''' shapes keep their empty defaults.
    ''' </summary>
    Sub New(ByVal pOrigin As AS_Point3d, ByVal pVektorX As AS_Vector3d, ByVal pVektorY As AS_Vector3d)
        _Koordinaten = New AS_CoordinatenSystem(pOrigin, pVektorX, pVektorY)
    End Sub

    ''' <summary>
    ''' Fills pProp from the entity row and the instance fields, and returns the description through
    ''' pDescription. CByte throws an OverflowException if LineWidth or LineQbColor is outside 0 to
    ''' 255. LineStiple and the colour bytes are not copied into pProp.
    ''' </summary>
    Public Sub GetPropertiesEx(ByRef pProp As AS_Panel.AS_ExportObjectProperties, ByRef pDescription As String)

        pProp.Geschoss = AS_ModelSpace.Entities(ID).Geschoss
        pProp.Layer = AS_ModelSpace.Entities(ID).Layer
        pProp.LineWidth = CByte(AS_ModelSpace.Entities(ID).LineWidth)
        pProp.LineQbColor = CByte(AS_ModelSpace.Entities(ID).LineQbColor)
        pProp.IsVisible = AS_ModelSpace.Entities(ID).IsVisible

        pProp.TextureIndex = _TextureNr

        pProp.PosNr = _PosNr
        pProp.BaugruppeNr = _BaugruppeNr
        pProp.IsVisPos = _IsVisPosNr
        pProp.IsVisBauGr = _IsVisBaugruppeNr
        pProp.IsVisDim = _IsVisDim
        pProp.IsVisDim2 = _IsVisDim2
        pDescription = _Description
    End Sub
    ''' <summary>
    ''' This is the reverse of GetPropertiesEx, except it also takes Red, Green and Blue from pProp.
    ''' Five attributes go into the entity row at ID, and everything else goes into instance fields.
    ''' LineStiple is left unchanged.
    ''' </summary>
    Public Sub SetPropertiesEx(ByRef pProp As AS_Panel.AS_ExportObjectProperties, ByVal pDescription As String)

        AS_ModelSpace.Entities(ID).Geschoss = pProp.Geschoss
        AS_ModelSpace.Entities(ID).Layer = pProp.Layer
        AS_ModelSpace.Entities(ID).LineWidth = pProp.LineWidth
        AS_ModelSpace.Entities(ID).LineQbColor = pProp.LineQbColor
        AS_ModelSpace.Entities(ID).IsVisible = pProp.IsVisible

        Red = pProp.Red
        Green = pProp.Green
        Blue = pProp.Blue

        _TextureNr = pProp.TextureIndex

        _PosNr = pProp.PosNr
        _BaugruppeNr = pProp.BaugruppeNr

        _IsVisPosNr = pProp.IsVisPos
        _IsVisBaugruppeNr = pProp.IsVisBauGr
        _IsVisDim = pProp.IsVisDim
        _IsVisDim2 = pProp.IsVisDim2
        _Description = pDescription
    End Sub

End Class
