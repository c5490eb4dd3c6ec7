' Wraps the Windows OpenGL, GLU, WGL and GDI entry points as shared P/Invoke declarations on a
' single class, together with the numeric constants and enumerations those calls expect, so
' callers write calls such as GL.glBegin(GL.GL_TRIANGLES). Two routines at the end build on the
' bindings. GetGlyphShape asks GDI for a character's native outline and walks its polygon and
' curve records. Tess feeds a flagged vertex list to the GLU tessellator through the Tao bindings,
' and the tessellator's callbacks append triangle records to the shared CodeVertexX/CodeVertexY
' arrays. Those arrays and the _CodeVertexcount index are state shared by Tess and its callbacks:
' Tess resets the index, the callbacks advance it, and Tess then copies the records out, so one
' tessellation has to finish before another starts. DoubleFromFixed converts the 16.16 fixed-point
' numbers found in glyph data.
Imports System.Runtime.InteropServices

''' <summary>
''' Every member is shared or is a nested type, so the class is used as a namespace and callers
''' never need an instance.
''' </summary>
Public Class GL
    ' OpenGL Konstanten, wie sie GL.GL_x gelesen werden (Werte aus gl.h)
    Public Const GL_3D As UInteger = &H601
    Public Const GL_3D_COLOR As UInteger = &H602
    Public Const GL_AMBIENT As UInteger = &H1200
    Public Const GL_AMBIENT_AND_DIFFUSE As UInteger = &H1602
    Public Const GL_BGR As UInteger = &H80E0
    Public Const GL_BITMAP_TOKEN As UInteger = &H704
    Public Const GL_BLEND As UInteger = &HBE2
    ''' <summary>
    ''' Buffer bits are single bits meant to be combined. GL_COLOR_BUFFER_BIT Or GL_DEPTH_BUFFER_BIT
    ''' gives &amp;H4100, which clears both buffers in one glClear call.
    ''' </summary>
    Public Const GL_COLOR_BUFFER_BIT As UInteger = &H4000
    Public Const GL_COLOR_MATERIAL As UInteger = &HB57
    Public Const GL_COMPILE As UInteger = &H1300
    Public Const GL_COMPILE_AND_EXECUTE As UInteger = &H1301
    Public Const GL_COPY_PIXEL_TOKEN As UInteger = &H706
    Public Const GL_DEPTH_BUFFER_BIT As UInteger = &H100
    Public Const GL_DEPTH_TEST As UInteger = &HB71
    Public Const GL_DIFFUSE As UInteger = &H1201
    Public Const GL_DRAW_PIXEL_TOKEN As UInteger = &H705
    Public Const GL_FEEDBACK As UInteger = &H1C01
    Public Const GL_FRONT As UInteger = &H404
    Public Const GL_LEQUAL As UInteger = &H203
    Public Const GL_LESS As UInteger = &H201
    ''' <summary>
    ''' Lights are numbered consecutively from this base, so light n is GL_LIGHT0 + n. For example,
    ''' &amp;H4000 + 3 = &amp;H4003, the same value as LightName.GL_LIGHT3 further down.
    ''' </summary>
    Public Const GL_LIGHT0 As UInteger = &H4000
    Public Const GL_LIGHTING As UInteger = &HB50
    Public Const GL_LINEAR As UInteger = &H2601
    Public Const GL_LINES As UInteger = &H1
    Public Const GL_LINE_LOOP As UInteger = &H2
    Public Const GL_LINE_RESET_TOKEN As UInteger = &H707
    Public Const GL_LINE_STIPPLE As UInteger = &HB24
    Public Const GL_LINE_TOKEN As UInteger = &H702
    Public Const GL_MODELVIEW As UInteger = &H1700
    Public Const GL_ONE_MINUS_SRC_ALPHA As UInteger = &H303
    Public Const GL_PASS_THROUGH_TOKEN As UInteger = &H700
    ''' <summary>
    ''' Primitive modes for glBegin are small consecutive codes, not bits. GL_POINTS is 0, so a mode
    ''' must be compared with = and never tested with And.
    ''' </summary>
    Public Const GL_POINTS As UInteger = &H0
    Public Const GL_POINT_TOKEN As UInteger = &H701
    Public Const GL_POLYGON As UInteger = &H9
    Public Const GL_POLYGON_OFFSET_FILL As UInteger = &H8037
    Public Const GL_POLYGON_TOKEN As UInteger = &H703
    Public Const GL_POSITION As UInteger = &H1203
    Public Const GL_PROJECTION As UInteger = &H1701
    Public Const GL_QUADS As UInteger = &H7
    Public Const GL_RENDER As UInteger = &H1C00
    Public Const GL_RGB As UInteger = &H1907
    Public Const GL_RGB8 As UInteger = &H8051
    Public Const GL_SHININESS As UInteger = &H1601
    Public Const GL_SPECULAR As UInteger = &H1202
    Public Const GL_SRC_ALPHA As UInteger = &H302
    Public Const GL_TEXTURE_2D As UInteger = &HDE1
    Public Const GL_TEXTURE_MAG_FILTER As UInteger = &H2800
    Public Const GL_TEXTURE_MIN_FILTER As UInteger = &H2801
    Public Const GL_TRIANGLES As UInteger = &H4
    Public Const GL_TRIANGLE_FAN As UInteger = &H6
    Public Const GL_TRIANGLE_STRIP As UInteger = &H5
    ''' <summary>
    ''' These unpack settings control how glTexImage2D and glDrawPixels read client memory. OpenGL's
    ''' default row alignment is 4, so an RGB byte image 5 pixels wide (15 bytes per row) is read as
    ''' if each row were padded to 16 bytes unless GL_UNPACK_ALIGNMENT is set to 1 first.
    ''' </summary>
    Public Const GL_UNPACK_ALIGNMENT As UInteger = &HCF5
    Public Const GL_UNPACK_ROW_LENGTH As UInteger = &HCF2
    Public Const GL_UNPACK_SKIP_PIXELS As UInteger = &HCF4
    Public Const GL_UNPACK_SKIP_ROWS As UInteger = &HCF3
    Public Const GL_UNSIGNED_BYTE As UInteger = &H1401

    ''' <summary>
    ''' CodeVertexX and CodeVertexY receive the tessellator output. BeginCallbk and VertexCallbk
    ''' write at index _CodeVertexcount and then advance it, and nothing grows the arrays. Both
    ''' arrays must therefore be allocated, with room for every record a tessellation can emit,
    ''' before Tess is called.
    ''' </summary>
    Public Shared CodeVertexX() As Double
    Public Shared CodeVertexY() As Double
    ''' <summary>
    ''' Length of the fixed face-name field in LogFont. The SizeConst on LogFont.lpszFace uses the
    ''' same 32, so the two values have to change together.
    ''' </summary>
    Public Const LF_FACESIZE As Short = 32

    ''' <summary>
    ''' A Declare statement binds by method name to the export of the named DLL. Every gl call acts
    ''' on the rendering context that wglMakeCurrent has made current on the calling thread, so the
    ''' WGL setup further down must come first.
    ''' </summary>
    Public Declare Sub glAccum Lib "opengl32.dll" (ByVal op As UInteger, ByVal value As Single)
    Public Declare Sub glAlphaFunc Lib "opengl32.dll" (ByVal func As UInteger, ByVal ref_notkeword As Single)
    ''' <summary>
    ''' GLboolean is marshaled as Byte: 0 means false and any nonzero value means true. Compare the
    ''' result with 0 rather than testing for equality with 1.
    ''' </summary>
    Public Declare Function glAreTexturesResident Lib "opengl32.dll" (ByVal n As Integer, ByVal textures As UInteger(), ByVal residences As Byte()) As Byte
    Public Declare Sub glArrayElement Lib "opengl32.dll" (ByVal i As Integer)
    ''' <summary>
    ''' Each glBegin must be matched by glEnd. Between the two, only vertex, color, normal,
    ''' texture-coordinate, material and list-call commands are accepted.
    ''' </summary>
    Public Declare Sub glBegin Lib "opengl32.dll" (ByVal mode As UInteger)
    Public Declare Sub glBindTexture Lib "opengl32.dll" (ByVal target As UInteger, ByVal texture As UInteger)
    Public Declare Sub glBitmap Lib "opengl32.dll" (ByVal width As Integer, ByVal height As Integer, ByVal xorig As Single, ByVal yorig As Single, ByVal xmove As Single, ByVal ymove As Single, ByVal bitmap As Byte())
    Public Declare Sub glBlendFunc Lib "opengl32.dll" (ByVal sfactor As UInteger, ByVal dfactor As UInteger)
    Public Declare Sub glCallList Lib "opengl32.dll" (ByVal list As UInteger)
    ''' <summary>
    ''' There are three overloads of one export, and the compiler picks one by the type of the lists
    ''' argument. The type argument must describe the element type actually passed:
    ''' DataType.GL_UNSIGNED_BYTE with Byte(), GL_UNSIGNED_INT with UInteger(). n counts elements,
    ''' not bytes.
    ''' </summary>
    Public Declare Sub glCallLists Lib "opengl32.dll" (ByVal n As Integer, ByVal type As UInteger, ByVal lists As IntPtr)
    Public Declare Sub glCallLists Lib "opengl32.dll" (ByVal n As Integer, ByVal type As UInteger, ByVal lists As UInteger())
    Public Declare Sub glCallLists Lib "opengl32.dll" (ByVal n As Integer, ByVal type As UInteger, ByVal lists As Byte())
    ''' <summary>
    ''' mask takes OR-ed buffer bits such as those in ClearConstants. Only the buffers named in the
    ''' mask are reset, to the values set by glClearColor and glClearDepth.
    ''' </summary>
    Public Declare Sub glClear Lib "opengl32.dll" (ByVal mask As UInteger)
    Public Declare Sub glClearAccum Lib "opengl32.dll" (ByVal red As Single, ByVal green As Single, ByVal blue As Single, ByVal alpha As Single)
    ''' <summary>
    ''' Components are clamped to 0..1, so (0.5, 0.5, 0.5, 1) clears to mid grey.
    ''' </summary>
    Public Declare Sub glClearColor Lib "opengl32.dll" (ByVal red As Single, ByVal green As Single, ByVal blue As Single, ByVal alpha As Single)
    Public Declare Sub glClearDepth Lib "opengl32.dll" (ByVal depth As Double)
    Public Declare Sub glClearIndex Lib "opengl32.dll" (ByVal c As Single)
    Public Declare Sub glClearStencil Lib "opengl32.dll" (ByVal s As Integer)
    ''' <summary>
    ''' equation holds four doubles (a, b, c, d). Points with a*x + b*y + c*z + d &gt;= 0 in eye
    ''' space are kept once the plane is enabled.
    ''' </summary>
    Public Declare Sub glClipPlane Lib "opengl32.dll" (ByVal plane As UInteger, ByVal equation As Double())
    Public Declare Sub glColor3b Lib "opengl32.dll" (ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte)
    Public Declare Sub glColor3bv Lib "opengl32.dll" (ByVal v As Byte())
    Public Declare Sub glColor3d Lib "opengl32.dll" (ByVal red As Double, ByVal green As Double, ByVal blue As Double)
    Public Declare Sub glColor3dv Lib "opengl32.dll" (ByVal v As Double())
    ''' <summary>
    ''' The suffix letters name the argument type, and a trailing v means the call takes an array
    ''' whose first 3 or 4 elements are read. Integer forms are scaled to 0..1, so glColor3ub(255,
    ''' 128, 0) yields roughly (1.0, 0.502, 0.0).
    ''' </summary>
    Public Declare Sub glColor3f Lib "opengl32.dll" (ByVal red As Single, ByVal green As Single, ByVal blue As Single)
    Public Declare Sub glColor3fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glColor3i Lib "opengl32.dll" (ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer)
    Public Declare Sub glColor3iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glColor3s Lib "opengl32.dll" (ByVal red As Short, ByVal green As Short, ByVal blue As Short)
    Public Declare Sub glColor3sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glColor3ub Lib "opengl32.dll" (ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte)
    Public Declare Sub glColor3ubv Lib "opengl32.dll" (ByVal v As Byte())
    Public Declare Sub glColor3ui Lib "opengl32.dll" (ByVal red As UInteger, ByVal green As UInteger, ByVal blue As UInteger)
    Public Declare Sub glColor3uiv Lib "opengl32.dll" (ByVal v As UInteger())
    Public Declare Sub glColor3us Lib "opengl32.dll" (ByVal red As UShort, ByVal green As UShort, ByVal blue As UShort)
    Public Declare Sub glColor3usv Lib "opengl32.dll" (ByVal v As UShort())
    Public Declare Sub glColor4b Lib "opengl32.dll" (ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte, ByVal alpha As Byte)
    Public Declare Sub glColor4bv Lib "opengl32.dll" (ByVal v As Byte())
    Public Declare Sub glColor4d Lib "opengl32.dll" (ByVal red As Double, ByVal green As Double, ByVal blue As Double, ByVal alpha As Double)
    Public Declare Sub glColor4dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glColor4f Lib "opengl32.dll" (ByVal red As Single, ByVal green As Single, ByVal blue As Single, ByVal alpha As Single)
    Public Declare Sub glColor4fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glColor4i Lib "opengl32.dll" (ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer, ByVal alpha As Integer)
    Public Declare Sub glColor4iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glColor4s Lib "opengl32.dll" (ByVal red As Short, ByVal green As Short, ByVal blue As Short, ByVal alpha As Short)
    Public Declare Sub glColor4sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glColor4ub Lib "opengl32.dll" (ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte, ByVal alpha As Byte)
    Public Declare Sub glColor4ubv Lib "opengl32.dll" (ByVal v As Byte())
    Public Declare Sub glColor4ui Lib "opengl32.dll" (ByVal red As UInteger, ByVal green As UInteger, ByVal blue As UInteger, ByVal alpha As UInteger)
    Public Declare Sub glColor4uiv Lib "opengl32.dll" (ByVal v As UInteger())
    Public Declare Sub glColor4us Lib "opengl32.dll" (ByVal red As UShort, ByVal green As UShort, ByVal blue As UShort, ByVal alpha As UShort)
    Public Declare Sub glColor4usv Lib "opengl32.dll" (ByVal v As UShort())
    Public Declare Sub glColorMask Lib "opengl32.dll" (ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte, ByVal alpha As Byte)
    Public Declare Sub glColorMaterial Lib "opengl32.dll" (ByVal face As UInteger, ByVal mode As UInteger)
    ''' <summary>
    ''' Array-pointer calls give OpenGL an address that it reads later, during glDrawArrays or
    ''' glDrawElements, not during this call.
    ''' </summary>
    Public Declare Sub glColorPointer Lib "opengl32.dll" (ByVal size As Integer, ByVal type As UInteger, ByVal stride As Integer, ByVal pointer As Integer())
    Public Declare Sub glCopyPixels Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal type As UInteger)
    Public Declare Sub glCopyTexImage1D Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal internalFormat As UInteger, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal border As Integer)
    Public Declare Sub glCopyTexImage2D Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal internalFormat As UInteger, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal border As Integer)
    Public Declare Sub glCopyTexSubImage1D Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal xoffset As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer)
    Public Declare Sub glCopyTexSubImage2D Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal xoffset As Integer, ByVal yoffset As Integer, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
    Public Declare Sub glCullFace Lib "opengl32.dll" (ByVal mode As UInteger)
    ''' <summary>
    ''' Deletes range consecutive display-list names starting at list. Names that were never used in
    ''' that range are skipped without error.
    ''' </summary>
    Public Declare Sub glDeleteLists Lib "opengl32.dll" (ByVal list As UInteger, ByVal range As Integer)
    Public Declare Sub glDeleteTextures Lib "opengl32.dll" (ByVal n As Integer, ByVal textures As UInteger())
    Public Declare Sub glDepthFunc Lib "opengl32.dll" (ByVal func As UInteger)
    Public Declare Sub glDepthMask Lib "opengl32.dll" (ByVal flag As Byte)
    Public Declare Sub glDepthRange Lib "opengl32.dll" (ByVal zNear As Double, ByVal zFar As Double)
    Public Declare Sub glDisable Lib "opengl32.dll" (ByVal cap As UInteger)
    Public Declare Sub glDisableClientState Lib "opengl32.dll" (ByVal array As UInteger)
    ''' <summary>
    ''' first and count index into the enabled arrays. Drawing 6 vertices from index 0 with
    ''' GL_TRIANGLES produces two triangles.
    ''' </summary>
    Public Declare Sub glDrawArrays Lib "opengl32.dll" (ByVal mode As UInteger, ByVal first As Integer, ByVal count As Integer)
    Public Declare Sub glDrawBuffer Lib "opengl32.dll" (ByVal mode As UInteger)
    ''' <summary>
    ''' indices is an Integer array, so type must be DataType.GL_UNSIGNED_INT for the driver to read
    ''' 4 bytes per index.
    ''' </summary>
    Public Declare Sub glDrawElements Lib "opengl32.dll" (ByVal mode As UInteger, ByVal count As Integer, ByVal type As UInteger, ByVal indices As Integer())
    ''' <summary>
    ''' The type argument must match the array overload chosen: GL_FLOAT for Single(),
    ''' GL_UNSIGNED_BYTE for Byte(). A 64x32 GL_RGB byte image needs 64*32*3 = 6144 bytes, plus any
    ''' row padding required by the unpack alignment.
    ''' </summary>
    Public Declare Sub glDrawPixels Lib "opengl32.dll" (ByVal width As Integer, ByVal height As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As Single())
    Public Declare Sub glDrawPixels Lib "opengl32.dll" (ByVal width As Integer, ByVal height As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As Byte())
    Public Declare Sub glEdgeFlag Lib "opengl32.dll" (ByVal flag As Byte)
    Public Declare Sub glEdgeFlagPointer Lib "opengl32.dll" (ByVal stride As Integer, ByVal pointer As Integer())
    Public Declare Sub glEdgeFlagv Lib "opengl32.dll" (ByVal flag As Byte())
    Public Declare Sub glEnable Lib "opengl32.dll" (ByVal cap As UInteger)
    Public Declare Sub glEnableClientState Lib "opengl32.dll" (ByVal array As UInteger)
    ''' <summary>
    ''' Closes the primitive opened by glBegin. Mismatched pairs raise GL_INVALID_OPERATION, which
    ''' glGetError reports.
    ''' </summary>
    Public Declare Sub glEnd Lib "opengl32.dll" ()
    ''' <summary>
    ''' Ends the list begun by glNewList. Display lists cannot be nested, so one glNewList must be
    ''' closed before the next opens.
    ''' </summary>
    Public Declare Sub glEndList Lib "opengl32.dll" ()
    Public Declare Sub glEvalCoord1d Lib "opengl32.dll" (ByVal u As Double)
    Public Declare Sub glEvalCoord1dv Lib "opengl32.dll" (ByVal u As Double())
    Public Declare Sub glEvalCoord1f Lib "opengl32.dll" (ByVal u As Single)
    Public Declare Sub glEvalCoord1fv Lib "opengl32.dll" (ByVal u As Single())
    Public Declare Sub glEvalCoord2d Lib "opengl32.dll" (ByVal u As Double, ByVal v As Double)
    Public Declare Sub glEvalCoord2dv Lib "opengl32.dll" (ByVal u As Double())
    Public Declare Sub glEvalCoord2f Lib "opengl32.dll" (ByVal u As Single, ByVal v As Single)
    Public Declare Sub glEvalCoord2fv Lib "opengl32.dll" (ByVal u As Single())
    Public Declare Sub glEvalMesh1 Lib "opengl32.dll" (ByVal mode As UInteger, ByVal i1 As Integer, ByVal i2 As Integer)
    Public Declare Sub glEvalMesh2 Lib "opengl32.dll" (ByVal mode As UInteger, ByVal i1 As Integer, ByVal i2 As Integer, ByVal j1 As Integer, ByVal j2 As Integer)
    Public Declare Sub glEvalPoint1 Lib "opengl32.dll" (ByVal i As Integer)
    Public Declare Sub glEvalPoint2 Lib "opengl32.dll" (ByVal i As Integer, ByVal j As Integer)
    ''' <summary>
    ''' Must be called before glRenderMode(GL_FEEDBACK). The driver writes into buffer while
    ''' rendering continues after this call returns, so the array has to stay at a fixed address
    ''' until feedback mode is left.
    ''' </summary>
    Public Declare Sub glFeedbackBuffer Lib "opengl32.dll" (ByVal size As Integer, ByVal type As UInteger, ByVal buffer As Single())
    ''' <summary>
    ''' glFinish blocks until all queued commands have completed. glFlush only submits them and
    ''' returns at once.
    ''' </summary>
    Public Declare Sub glFinish Lib "opengl32.dll" ()
    Public Declare Sub glFlush Lib "opengl32.dll" ()
    Public Declare Sub glFogf Lib "opengl32.dll" (ByVal pname As UInteger, ByVal param As Single)
    Public Declare Sub glFogfv Lib "opengl32.dll" (ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glFogi Lib "opengl32.dll" (ByVal pname As UInteger, ByVal param As Integer)
    Public Declare Sub glFogiv Lib "opengl32.dll" (ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glFrontFace Lib "opengl32.dll" (ByVal mode As UInteger)
    ''' <summary>
    ''' zNear and zFar must both be positive. Depth precision drops as the ratio zFar/zNear grows.
    ''' </summary>
    Public Declare Sub glFrustum Lib "opengl32.dll" (ByVal left As Double, ByVal right As Double, ByVal bottom As Double, ByVal top As Double, ByVal zNear As Double, ByVal zFar As Double)
    ''' <summary>
    ''' Returns the first of range consecutive unused list names, or 0 if that many cannot be
    ''' reserved. glGenLists(256) returning b reserves b to b + 255.
    ''' </summary>
    Public Declare Function glGenLists Lib "opengl32.dll" (ByVal range As Integer) As UInteger
    ''' <summary>
    ''' The textures array must hold at least n elements. It receives the new names.
    ''' </summary>
    Public Declare Sub glGenTextures Lib "opengl32.dll" (ByVal n As Integer, ByVal textures As UInteger())
    Public Declare Sub glGetBooleanv Lib "opengl32.dll" (ByVal pname As UInteger, ByVal params_notkeyword As Byte())
    Public Declare Sub glGetClipPlane Lib "opengl32.dll" (ByVal plane As UInteger, ByVal equation As Double())
    Public Declare Sub glGetDoublev Lib "opengl32.dll" (ByVal pname As UInteger, ByVal params_notkeyword As Double())
    ''' <summary>
    ''' Errors latch until read. Call this repeatedly until it returns ErrorCode.GL_NO_ERROR to
    ''' drain every pending error.
    ''' </summary>
    Public Declare Function glGetError Lib "opengl32.dll" () As UInteger
    ''' <summary>
    ''' The output array must be large enough for the queried value: 16 entries for
    ''' GL_MODELVIEW_MATRIX, 4 for GL_VIEWPORT.
    ''' </summary>
    Public Declare Sub glGetFloatv Lib "opengl32.dll" (ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glGetIntegerv Lib "opengl32.dll" (ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glGetLightfv Lib "opengl32.dll" (ByVal light As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glGetLightiv Lib "opengl32.dll" (ByVal light As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glGetMapdv Lib "opengl32.dll" (ByVal target As UInteger, ByVal query As UInteger, ByVal v As Double())
    Public Declare Sub glGetMapfv Lib "opengl32.dll" (ByVal target As UInteger, ByVal query As UInteger, ByVal v As Single())
    Public Declare Sub glGetMapiv Lib "opengl32.dll" (ByVal target As UInteger, ByVal query As UInteger, ByVal v As Integer())
    Public Declare Sub glGetMaterialfv Lib "opengl32.dll" (ByVal face As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glGetMaterialiv Lib "opengl32.dll" (ByVal face As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glGetPixelMapfv Lib "opengl32.dll" (ByVal map As UInteger, ByVal values As Single())
    Public Declare Sub glGetPixelMapuiv Lib "opengl32.dll" (ByVal map As UInteger, ByVal values As UInteger())
    Public Declare Sub glGetPixelMapusv Lib "opengl32.dll" (ByVal map As UInteger, ByVal values As UShort())
    Public Declare Sub glGetPointerv Lib "opengl32.dll" (ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glGetPolygonStipple Lib "opengl32.dll" (ByVal mask As Byte())
    Public Declare Sub glGetTexEnvfv Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glGetTexEnviv Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glGetTexGendv Lib "opengl32.dll" (ByVal coord As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Double())
    Public Declare Sub glGetTexGenfv Lib "opengl32.dll" (ByVal coord As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glGetTexGeniv Lib "opengl32.dll" (ByVal coord As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glGetTexImage Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As Integer())
    Public Declare Sub glGetTexLevelParameterfv Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glGetTexLevelParameteriv Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glGetTexParameterfv Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glGetTexParameteriv Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glHint Lib "opengl32.dll" (ByVal target As UInteger, ByVal mode As UInteger)
    Public Declare Sub glIndexMask Lib "opengl32.dll" (ByVal mask As UInteger)
    Public Declare Sub glIndexPointer Lib "opengl32.dll" (ByVal type As UInteger, ByVal stride As Integer, ByVal pointer As Integer())
    Public Declare Sub glIndexd Lib "opengl32.dll" (ByVal c As Double)
    Public Declare Sub glIndexdv Lib "opengl32.dll" (ByVal c As Double())
    Public Declare Sub glIndexf Lib "opengl32.dll" (ByVal c As Single)
    Public Declare Sub glIndexfv Lib "opengl32.dll" (ByVal c As Single())
    Public Declare Sub glIndexi Lib "opengl32.dll" (ByVal c As Integer)
    Public Declare Sub glIndexiv Lib "opengl32.dll" (ByVal c As Integer())
    Public Declare Sub glIndexs Lib "opengl32.dll" (ByVal c As Short)
    Public Declare Sub glIndexsv Lib "opengl32.dll" (ByVal c As Short())
    Public Declare Sub glIndexub Lib "opengl32.dll" (ByVal c As Byte)
    Public Declare Sub glIndexubv Lib "opengl32.dll" (ByVal c As Byte())
    Public Declare Sub glInitNames Lib "opengl32.dll" ()
    Public Declare Sub glInterleavedArrays Lib "opengl32.dll" (ByVal format As UInteger, ByVal stride As Integer, ByVal pointer As Integer())
    ''' <summary>
    ''' Returns a Byte; see glAreTexturesResident for how to interpret it.
    ''' </summary>
    Public Declare Function glIsEnabled Lib "opengl32.dll" (ByVal cap As UInteger) As Byte
    Public Declare Function glIsList Lib "opengl32.dll" (ByVal list As UInteger) As Byte
    Public Declare Function glIsTexture Lib "opengl32.dll" (ByVal texture As UInteger) As Byte
    Public Declare Sub glLightModelf Lib "opengl32.dll" (ByVal pname As UInteger, ByVal param As Single)
    Public Declare Sub glLightModelfv Lib "opengl32.dll" (ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glLightModeli Lib "opengl32.dll" (ByVal pname As UInteger, ByVal param As Integer)
    Public Declare Sub glLightModeliv Lib "opengl32.dll" (ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glLightf Lib "opengl32.dll" (ByVal light As UInteger, ByVal pname As UInteger, ByVal param As Single)
    Public Declare Sub glLightfv Lib "opengl32.dll" (ByVal light As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glLighti Lib "opengl32.dll" (ByVal light As UInteger, ByVal pname As UInteger, ByVal param As Integer)
    Public Declare Sub glLightiv Lib "opengl32.dll" (ByVal light As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    ''' <summary>
    ''' Each of the 16 pattern bits is repeated factor times along the line (factor 1 to 256). With
    ''' &amp;HF0F0 and factor 2, the line draws 8 pixels, skips 8, and so on. The pattern takes
    ''' effect only while GL_LINE_STIPPLE is enabled.
    ''' </summary>
    Public Declare Sub glLineStipple Lib "opengl32.dll" (ByVal factor As Integer, ByVal pattern As UShort)
    Public Declare Sub glLineWidth Lib "opengl32.dll" (ByVal width As Single)
    ''' <summary>
    ''' The base is added to every name passed to glCallLists. A base of b turns byte 65 into list b
    ''' + 65.
    ''' </summary>
    Public Declare Sub glListBase Lib "opengl32.dll" (ByVal base_notkeyword As UInteger)
    ''' <summary>
    ''' Replaces whichever matrix glMatrixMode last selected.
    ''' </summary>
    Public Declare Sub glLoadIdentity Lib "opengl32.dll" ()
    ''' <summary>
    ''' m holds 16 values in column-major order, so the translation sits in elements 12, 13 and 14.
    ''' </summary>
    Public Declare Sub glLoadMatrixd Lib "opengl32.dll" (ByVal m As Double())
    Public Declare Sub glLoadMatrixf Lib "opengl32.dll" (ByVal m As Single())
    Public Declare Sub glLoadName Lib "opengl32.dll" (ByVal name As UInteger)
    Public Declare Sub glLogicOp Lib "opengl32.dll" (ByVal opcode As UInteger)
    Public Declare Sub glMap1d Lib "opengl32.dll" (ByVal target As UInteger, ByVal u1 As Double, ByVal u2 As Double, ByVal stride As Integer, ByVal order As Integer, ByVal points As Double())
    Public Declare Sub glMap1f Lib "opengl32.dll" (ByVal target As UInteger, ByVal u1 As Single, ByVal u2 As Single, ByVal stride As Integer, ByVal order As Integer, ByVal points As Single())
    Public Declare Sub glMap2d Lib "opengl32.dll" (ByVal target As UInteger, ByVal u1 As Double, ByVal u2 As Double, ByVal ustride As Integer, ByVal uorder As Integer, ByVal v1 As Double, ByVal v2 As Double, ByVal vstride As Integer, ByVal vorder As Integer, ByVal points As Double())
    Public Declare Sub glMap2f Lib "opengl32.dll" (ByVal target As UInteger, ByVal u1 As Single, ByVal u2 As Single, ByVal ustride As Integer, ByVal uorder As Integer, ByVal v1 As Single, ByVal v2 As Single, ByVal vstride As Integer, ByVal vorder As Integer, ByVal points As Single())
    Public Declare Sub glMapGrid1d Lib "opengl32.dll" (ByVal un As Integer, ByVal u1 As Double, ByVal u2 As Double)
    Public Declare Sub glMapGrid1f Lib "opengl32.dll" (ByVal un As Integer, ByVal u1 As Single, ByVal u2 As Single)
    Public Declare Sub glMapGrid2d Lib "opengl32.dll" (ByVal un As Integer, ByVal u1 As Double, ByVal u2 As Double, ByVal vn As Integer, ByVal v1 As Double, ByVal v2 As Double)
    Public Declare Sub glMapGrid2f Lib "opengl32.dll" (ByVal un As Integer, ByVal u1 As Single, ByVal u2 As Single, ByVal vn As Integer, ByVal v1 As Single, ByVal v2 As Single)
    Public Declare Sub glMaterialf Lib "opengl32.dll" (ByVal face As UInteger, ByVal pname As UInteger, ByVal param As Single)
    Public Declare Sub glMaterialfv Lib "opengl32.dll" (ByVal face As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glMateriali Lib "opengl32.dll" (ByVal face As UInteger, ByVal pname As UInteger, ByVal param As Integer)
    Public Declare Sub glMaterialiv Lib "opengl32.dll" (ByVal face As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    ''' <summary>
    ''' Later matrix calls act on the stack chosen here, which stays selected until changed again.
    ''' </summary>
    Public Declare Sub glMatrixMode Lib "opengl32.dll" (ByVal mode As UInteger)
    Public Declare Sub glMultMatrixd Lib "opengl32.dll" (ByVal m As Double())
    Public Declare Sub glMultMatrixf Lib "opengl32.dll" (ByVal m As Single())
    ''' <summary>
    ''' mode is ListMode.GL_COMPILE to record only, or GL_COMPILE_AND_EXECUTE to record and run at
    ''' the same time.
    ''' </summary>
    Public Declare Sub glNewList Lib "opengl32.dll" (ByVal list As UInteger, ByVal mode As UInteger)
    Public Declare Sub glNormal3b Lib "opengl32.dll" (ByVal nx As Byte, ByVal ny As Byte, ByVal nz As Byte)
    Public Declare Sub glNormal3bv Lib "opengl32.dll" (ByVal v As Byte())
    Public Declare Sub glNormal3d Lib "opengl32.dll" (ByVal nx As Double, ByVal ny As Double, ByVal nz As Double)
    Public Declare Sub glNormal3dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glNormal3f Lib "opengl32.dll" (ByVal nx As Single, ByVal ny As Single, ByVal nz As Single)
    Public Declare Sub glNormal3fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glNormal3i Lib "opengl32.dll" (ByVal nx As Integer, ByVal ny As Integer, ByVal nz As Integer)
    Public Declare Sub glNormal3iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glNormal3s Lib "opengl32.dll" (ByVal nx As Short, ByVal ny As Short, ByVal nz As Short)
    Public Declare Sub glNormal3sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glNormalPointer Lib "opengl32.dll" (ByVal type As UInteger, ByVal stride As Integer, ByVal pointer As Single())
    ''' <summary>
    ''' Maps the box left..right, bottom..top, -zNear..-zFar onto the view volume with no
    ''' perspective divide.
    ''' </summary>
    Public Declare Sub glOrtho Lib "opengl32.dll" (ByVal left As Double, ByVal right As Double, ByVal bottom As Double, ByVal top As Double, ByVal zNear As Double, ByVal zFar As Double)
    Public Declare Sub glPassThrough Lib "opengl32.dll" (ByVal token As Single)
    Public Declare Sub glPixelMapfv Lib "opengl32.dll" (ByVal map As UInteger, ByVal mapsize As Integer, ByVal values As Single())
    Public Declare Sub glPixelMapuiv Lib "opengl32.dll" (ByVal map As UInteger, ByVal mapsize As Integer, ByVal values As UInteger())
    Public Declare Sub glPixelMapusv Lib "opengl32.dll" (ByVal map As UInteger, ByVal mapsize As Integer, ByVal values As UShort())
    Public Declare Sub glPixelStoref Lib "opengl32.dll" (ByVal pname As UInteger, ByVal param As Single)
    ''' <summary>
    ''' pname comes from the GL_UNPACK_* and GL_PACK_* codes. An alignment must be 1, 2, 4 or 8.
    ''' </summary>
    Public Declare Sub glPixelStorei Lib "opengl32.dll" (ByVal pname As UInteger, ByVal param As Integer)
    Public Declare Sub glPixelTransferf Lib "opengl32.dll" (ByVal pname As UInteger, ByVal param As Single)
    Public Declare Sub glPixelTransferi Lib "opengl32.dll" (ByVal pname As UInteger, ByVal param As Integer)
    Public Declare Sub glPixelZoom Lib "opengl32.dll" (ByVal xfactor As Single, ByVal yfactor As Single)
    Public Declare Sub glPointSize Lib "opengl32.dll" (ByVal size As Single)
    Public Declare Sub glPolygonMode Lib "opengl32.dll" (ByVal face As UInteger, ByVal mode As UInteger)
    Public Declare Sub glPolygonOffset Lib "opengl32.dll" (ByVal factor As Single, ByVal units As Single)
    Public Declare Sub glPolygonStipple Lib "opengl32.dll" (ByVal mask As Byte())
    ''' <summary>
    ''' Each glPopAttrib restores the groups saved by the matching glPushAttrib. Popping an empty
    ''' stack raises GL_STACK_UNDERFLOW.
    ''' </summary>
    Public Declare Sub glPopAttrib Lib "opengl32.dll" ()
    Public Declare Sub glPopClientAttrib Lib "opengl32.dll" ()
    Public Declare Sub glPopMatrix Lib "opengl32.dll" ()
    Public Declare Sub glPopName Lib "opengl32.dll" ()
    Public Declare Sub glPrioritizeTextures Lib "opengl32.dll" (ByVal n As Integer, ByVal textures As UInteger(), ByVal priorities As Single())
    ''' <summary>
    ''' mask takes AttribMask bits, for example GL_ENABLE_BIT Or GL_LIGHTING_BIT = &amp;H2040.
    ''' </summary>
    Public Declare Sub glPushAttrib Lib "opengl32.dll" (ByVal mask As UInteger)
    Public Declare Sub glPushClientAttrib Lib "opengl32.dll" (ByVal mask As UInteger)
    ''' <summary>
    ''' Must be paired with glPopMatrix on the same matrix mode. Stack depth is limited by
    ''' GL_MAX_MODELVIEW_STACK_DEPTH and its relatives.
    ''' </summary>
    Public Declare Sub glPushMatrix Lib "opengl32.dll" ()
    Public Declare Sub glPushName Lib "opengl32.dll" (ByVal name As UInteger)
    Public Declare Sub glRasterPos2d Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double)
    Public Declare Sub glRasterPos2dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glRasterPos2f Lib "opengl32.dll" (ByVal x As Single, ByVal y As Single)
    Public Declare Sub glRasterPos2fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glRasterPos2i Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer)
    Public Declare Sub glRasterPos2iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glRasterPos2s Lib "opengl32.dll" (ByVal x As Short, ByVal y As Short)
    Public Declare Sub glRasterPos2sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glRasterPos3d Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Public Declare Sub glRasterPos3dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glRasterPos3f Lib "opengl32.dll" (ByVal x As Single, ByVal y As Single, ByVal z As Single)
    Public Declare Sub glRasterPos3fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glRasterPos3i Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal z As Integer)
    Public Declare Sub glRasterPos3iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glRasterPos3s Lib "opengl32.dll" (ByVal x As Short, ByVal y As Short, ByVal z As Short)
    Public Declare Sub glRasterPos3sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glRasterPos4d Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double)
    Public Declare Sub glRasterPos4dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glRasterPos4f Lib "opengl32.dll" (ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal w As Single)
    Public Declare Sub glRasterPos4fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glRasterPos4i Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal w As Integer)
    Public Declare Sub glRasterPos4iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glRasterPos4s Lib "opengl32.dll" (ByVal x As Short, ByVal y As Short, ByVal z As Short, ByVal w As Short)
    Public Declare Sub glRasterPos4sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glReadBuffer Lib "opengl32.dll" (ByVal mode As UInteger)
    ''' <summary>
    ''' Rows are returned bottom row first. The destination needs width*height*components bytes
    ''' after the pack alignment is applied; the IntPtr overload below writes to raw memory with the
    ''' same size rule.
    ''' </summary>
    Public Declare Sub glReadPixels Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As Byte())
    Public Declare Sub glReadPixels Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As IntPtr)
    Public Declare Sub glRectd Lib "opengl32.dll" (ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
    Public Declare Sub glRectdv Lib "opengl32.dll" (ByVal v1 As Double(), ByVal v2 As Double())
    Public Declare Sub glRectf Lib "opengl32.dll" (ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
    Public Declare Sub glRectfv Lib "opengl32.dll" (ByVal v1 As Single(), ByVal v2 As Single())
    Public Declare Sub glRecti Lib "opengl32.dll" (ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
    Public Declare Sub glRectiv Lib "opengl32.dll" (ByVal v1 As Integer(), ByVal v2 As Integer())
    Public Declare Sub glRects Lib "opengl32.dll" (ByVal x1 As Short, ByVal y1 As Short, ByVal x2 As Short, ByVal y2 As Short)
    Public Declare Sub glRectsv Lib "opengl32.dll" (ByVal v1 As Short(), ByVal v2 As Short())
    ''' <summary>
    ''' Switching modes returns the number of values written (feedback) or hits recorded (selection)
    ''' during the mode being left. A negative result means the buffer overflowed.
    ''' </summary>
    Public Declare Function glRenderMode Lib "opengl32.dll" (ByVal mode As UInteger) As Integer
    ''' <summary>
    ''' angle is in degrees, and the axis (x, y, z) is normalized by the driver.
    ''' </summary>
    Public Declare Sub glRotated Lib "opengl32.dll" (ByVal angle As Double, ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Public Declare Sub glRotatef Lib "opengl32.dll" (ByVal angle As Single, ByVal x As Single, ByVal y As Single, ByVal z As Single)
    Public Declare Sub glScaled Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Public Declare Sub glScalef Lib "opengl32.dll" (ByVal x As Single, ByVal y As Single, ByVal z As Single)
    Public Declare Sub glScissor Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
    ''' <summary>
    ''' Like glFeedbackBuffer, it must be set before glRenderMode(GL_SELECT), and the array is
    ''' written during later drawing.
    ''' </summary>
    Public Declare Sub glSelectBuffer Lib "opengl32.dll" (ByVal size As Integer, ByVal buffer As UInteger())
    Public Declare Sub glShadeModel Lib "opengl32.dll" (ByVal mode As UInteger)
    Public Declare Sub glStencilFunc Lib "opengl32.dll" (ByVal func As UInteger, ByVal ref_notkeword As Integer, ByVal mask As UInteger)
    Public Declare Sub glStencilMask Lib "opengl32.dll" (ByVal mask As UInteger)
    Public Declare Sub glStencilOp Lib "opengl32.dll" (ByVal fail As UInteger, ByVal zfail As UInteger, ByVal zpass As UInteger)
    Public Declare Sub glTexCoord1d Lib "opengl32.dll" (ByVal s As Double)
    Public Declare Sub glTexCoord1dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glTexCoord1f Lib "opengl32.dll" (ByVal s As Single)
    Public Declare Sub glTexCoord1fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glTexCoord1i Lib "opengl32.dll" (ByVal s As Integer)
    Public Declare Sub glTexCoord1iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glTexCoord1s Lib "opengl32.dll" (ByVal s As Short)
    Public Declare Sub glTexCoord1sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glTexCoord2d Lib "opengl32.dll" (ByVal s As Double, ByVal t As Double)
    Public Declare Sub glTexCoord2dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glTexCoord2f Lib "opengl32.dll" (ByVal s As Single, ByVal t As Single)
    Public Declare Sub glTexCoord2fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glTexCoord2i Lib "opengl32.dll" (ByVal s As Integer, ByVal t As Integer)
    Public Declare Sub glTexCoord2iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glTexCoord2s Lib "opengl32.dll" (ByVal s As Short, ByVal t As Short)
    Public Declare Sub glTexCoord2sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glTexCoord3d Lib "opengl32.dll" (ByVal s As Double, ByVal t As Double, ByVal r As Double)
    Public Declare Sub glTexCoord3dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glTexCoord3f Lib "opengl32.dll" (ByVal s As Single, ByVal t As Single, ByVal r As Single)
    Public Declare Sub glTexCoord3fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glTexCoord3i Lib "opengl32.dll" (ByVal s As Integer, ByVal t As Integer, ByVal r As Integer)
    Public Declare Sub glTexCoord3iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glTexCoord3s Lib "opengl32.dll" (ByVal s As Short, ByVal t As Short, ByVal r As Short)
    Public Declare Sub glTexCoord3sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glTexCoord4d Lib "opengl32.dll" (ByVal s As Double, ByVal t As Double, ByVal r As Double, ByVal q As Double)
    Public Declare Sub glTexCoord4dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glTexCoord4f Lib "opengl32.dll" (ByVal s As Single, ByVal t As Single, ByVal r As Single, ByVal q As Single)
    Public Declare Sub glTexCoord4fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glTexCoord4i Lib "opengl32.dll" (ByVal s As Integer, ByVal t As Integer, ByVal r As Integer, ByVal q As Integer)
    Public Declare Sub glTexCoord4iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glTexCoord4s Lib "opengl32.dll" (ByVal s As Short, ByVal t As Short, ByVal r As Short, ByVal q As Short)
    Public Declare Sub glTexCoord4sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glTexCoordPointer Lib "opengl32.dll" (ByVal size As Integer, ByVal type As UInteger, ByVal stride As Integer, ByVal pointer As Single())
    Public Declare Sub glTexEnvf Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal param As Single)
    Public Declare Sub glTexEnvfv Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glTexEnvi Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal param As Integer)
    Public Declare Sub glTexEnviv Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glTexGend Lib "opengl32.dll" (ByVal coord As UInteger, ByVal pname As UInteger, ByVal param As Double)
    Public Declare Sub glTexGendv Lib "opengl32.dll" (ByVal coord As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Double())
    Public Declare Sub glTexGenf Lib "opengl32.dll" (ByVal coord As UInteger, ByVal pname As UInteger, ByVal param As Single)
    Public Declare Sub glTexGenfv Lib "opengl32.dll" (ByVal coord As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    Public Declare Sub glTexGeni Lib "opengl32.dll" (ByVal coord As UInteger, ByVal pname As UInteger, ByVal param As Integer)
    Public Declare Sub glTexGeniv Lib "opengl32.dll" (ByVal coord As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glTexImage1D Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal internalformat As Integer, ByVal width As Integer, ByVal border As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As Byte())
    ''' <summary>
    ''' internalformat is typed Integer while the format constants are UInteger, so a value such as
    ''' GL_RGB8 needs CInt. Under OpenGL 1.1, width and height must be powers of two (plus twice the
    ''' border).
    ''' </summary>
    Public Declare Sub glTexImage2D Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal internalformat As Integer, ByVal width As Integer, ByVal height As Integer, ByVal border As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As Byte())
    Public Declare Sub glTexImage2D Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal internalformat As Integer, ByVal width As Integer, ByVal height As Integer, ByVal border As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As IntPtr)
    Public Declare Sub glTexParameterf Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal param As Single)
    Public Declare Sub glTexParameterfv Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Single())
    ''' <summary>
    ''' Sets per-texture state on the texture currently bound to target. With a mipmap filter and
    ''' only level 0 loaded, the texture is incomplete.
    ''' </summary>
    Public Declare Sub glTexParameteri Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal param As Integer)
    Public Declare Sub glTexParameteriv Lib "opengl32.dll" (ByVal target As UInteger, ByVal pname As UInteger, ByVal params_notkeyword As Integer())
    Public Declare Sub glTexSubImage1D Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal xoffset As Integer, ByVal width As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As Integer())
    Public Declare Sub glTexSubImage2D Lib "opengl32.dll" (ByVal target As UInteger, ByVal level As Integer, ByVal xoffset As Integer, ByVal yoffset As Integer, ByVal width As Integer, ByVal height As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal pixels As Byte())
    Public Declare Sub glTranslated Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Public Declare Sub glTranslatef Lib "opengl32.dll" (ByVal x As Single, ByVal y As Single, ByVal z As Single)
    Public Declare Sub glVertex2d Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double)
    Public Declare Sub glVertex2dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glVertex2f Lib "opengl32.dll" (ByVal x As Single, ByVal y As Single)
    Public Declare Sub glVertex2fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glVertex2i Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer)
    Public Declare Sub glVertex2iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glVertex2s Lib "opengl32.dll" (ByVal x As Short, ByVal y As Short)
    Public Declare Sub glVertex2sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glVertex3d Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Public Declare Sub glVertex3dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glVertex3f Lib "opengl32.dll" (ByVal x As Single, ByVal y As Single, ByVal z As Single)
    Public Declare Sub glVertex3fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glVertex3i Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal z As Integer)
    Public Declare Sub glVertex3iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glVertex3s Lib "opengl32.dll" (ByVal x As Short, ByVal y As Short, ByVal z As Short)
    Public Declare Sub glVertex3sv Lib "opengl32.dll" (ByVal v As Short())
    Public Declare Sub glVertex4d Lib "opengl32.dll" (ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double)
    Public Declare Sub glVertex4dv Lib "opengl32.dll" (ByVal v As Double())
    Public Declare Sub glVertex4f Lib "opengl32.dll" (ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal w As Single)
    Public Declare Sub glVertex4fv Lib "opengl32.dll" (ByVal v As Single())
    Public Declare Sub glVertex4i Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal w As Integer)
    Public Declare Sub glVertex4iv Lib "opengl32.dll" (ByVal v As Integer())
    Public Declare Sub glVertex4s Lib "opengl32.dll" (ByVal x As Short, ByVal y As Short, ByVal z As Short, ByVal w As Short)
    Public Declare Sub glVertex4sv Lib "opengl32.dll" (ByVal v As Short())
    ''' <summary>
    ''' Like every pointer-taking call here, the managed array is pinned only while the call runs,
    ''' but OpenGL keeps the address for later draws. The array has to be pinned with a GCHandle, as
    ''' Tess does, for as long as the pointer is in use.
    ''' </summary>
    Public Declare Sub glVertexPointer Lib "opengl32.dll" (ByVal size As Integer, ByVal type As UInteger, ByVal stride As Integer, ByVal pointer As Single())
    ''' <summary>
    ''' x and y are the lower-left corner in window pixels. Width and height usually follow the
    ''' client area on every resize.
    ''' </summary>
    Public Declare Sub glViewport Lib "opengl32.dll" (ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)

    ''' <summary>
    ''' Same as glOrtho with near -1 and far 1.
    ''' </summary>
    Public Declare Sub gluOrtho2D Lib "Glu32.dll" (ByVal left As Double, ByVal right As Double, ByVal bottom As Double, ByVal top As Double)
    ''' <summary>
    ''' fovy is in degrees and aspect is width/height, so a 640x480 viewport gives 1.333. zNear must
    ''' be greater than 0.
    ''' </summary>
    Public Declare Sub gluPerspective Lib "Glu32.dll" (ByVal fovy As Double, ByVal aspect As Double, ByVal zNear As Double, ByVal zFar As Double)
    ''' <summary>
    ''' viewport is the four integers read with glGetIntegerv(GL_VIEWPORT). Window y runs bottom-up,
    ''' so a mouse y must be converted as viewport(3) - mouseY.
    ''' </summary>
    Public Declare Sub gluPickMatrix Lib "Glu32.dll" (ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double, ByVal viewport As Integer())
    ''' <summary>
    ''' Multiplies the current matrix, so glLoadIdentity usually comes first in modelview mode.
    ''' </summary>
    Public Declare Sub gluLookAt Lib "Glu32.dll" (ByVal eyex As Double, ByVal eyey As Double, ByVal eyez As Double, ByVal centerx As Double, ByVal centery As Double, ByVal centerz As Double, ByVal upx As Double, ByVal upy As Double, ByVal upz As Double)
    ''' <summary>
    ''' The outputs are arrays; each result lands in element 0 of winx, winy and winz.
    ''' </summary>
    Public Declare Sub gluProject Lib "Glu32.dll" (ByVal objx As Double, ByVal objy As Double, ByVal objz As Double, ByVal modelMatrix As Double(), ByVal projMatrix As Double(), ByVal viewport As Integer(), ByVal winx As Double(), ByVal winy As Double(), ByVal winz As Double())
    ''' <summary>
    ''' winz is a depth in 0..1, where 0 maps to the near plane and 1 to the far plane. The object
    ''' coordinates come back through the ByRef parameters.
    ''' </summary>
    Public Declare Sub gluUnProject Lib "Glu32.dll" (ByVal winx As Double, ByVal winy As Double, ByVal winz As Double, ByVal modelMatrix As Double(), ByVal projMatrix As Double(), ByVal viewport As Integer(), ByRef objx As Double, ByRef objy As Double, ByRef objz As Double)
    Public Declare Sub gluScaleImage Lib "Glu32.dll" (ByVal format As Integer, ByVal widthin As Integer, ByVal heightin As Integer, ByVal typein As Integer, ByVal datain As Integer(), ByVal widthout As Integer, ByVal heightout As Integer, ByVal typeout As Integer, ByVal dataout As Integer())
    Public Declare Sub gluBuild1DMipmaps Lib "Glu32.dll" (ByVal target As UInteger, ByVal components As UInteger, ByVal width As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal data As IntPtr)
    ''' <summary>
    ''' data points to unmanaged or pinned memory such as BitmapData.Scan0. Any image size is
    ''' accepted because GLU rescales to powers of two before building each level.
    ''' </summary>
    Public Declare Sub gluBuild2DMipmaps Lib "Glu32.dll" (ByVal target As UInteger, ByVal components As UInteger, ByVal width As Integer, ByVal height As Integer, ByVal format As UInteger, ByVal type As UInteger, ByVal data As IntPtr)
    ''' <summary>
    ''' Returns IntPtr.Zero when memory runs out. A non-zero handle must be released with
    ''' gluDeleteQuadric.
    ''' </summary>
    Public Declare Function gluNewQuadric Lib "Glu32.dll" () As IntPtr
    Public Declare Sub gluDeleteQuadric Lib "Glu32.dll" (ByVal state As IntPtr)
    Public Declare Sub gluQuadricNormals Lib "Glu32.dll" (ByVal quadObject As IntPtr, ByVal normals As UInteger)
    Public Declare Sub gluQuadricTexture Lib "Glu32.dll" (ByVal quadObject As IntPtr, ByVal textureCoords As Integer)
    Public Declare Sub gluQuadricOrientation Lib "Glu32.dll" (ByVal quadObject As IntPtr, ByVal orientation As Integer)
    Public Declare Sub gluQuadricDrawStyle Lib "Glu32.dll" (ByVal quadObject As IntPtr, ByVal drawStyle As UInteger)
    ''' <summary>
    ''' Builds the cylinder along +z from 0 to height, with slices around the axis and stacks along
    ''' it.
    ''' </summary>
    Public Declare Sub gluCylinder Lib "Glu32.dll" (ByVal qobj As IntPtr, ByVal baseRadius As Double, ByVal topRadius As Double, ByVal height As Double, ByVal slices As Integer, ByVal stacks As Integer)
    Public Declare Sub gluDisk Lib "Glu32.dll" (ByVal qobj As IntPtr, ByVal innerRadius As Double, ByVal outerRadius As Double, ByVal slices As Integer, ByVal loops As Integer)
    Public Declare Sub gluPartialDisk Lib "Glu32.dll" (ByVal qobj As IntPtr, ByVal innerRadius As Double, ByVal outerRadius As Double, ByVal slices As Integer, ByVal loops As Integer, ByVal startAngle As Double, ByVal sweepAngle As Double)
    ''' <summary>
    ''' Centered at the current origin. slices and stacks set how finely it is divided.
    ''' </summary>
    Public Declare Sub gluSphere Lib "Glu32.dll" (ByVal qobj As IntPtr, ByVal radius As Double, ByVal slices As Integer, ByVal stacks As Integer)

    Public Declare Function gluNewTess Lib "Glu32.dll" () As IntPtr
    Public Declare Sub gluDeleteTess Lib "Glu32.dll" (ByVal tess As IntPtr)
    ''' <summary>
    ''' The calls run in this order: gluTessBeginPolygon, then for each contour gluTessBeginContour,
    ''' gluTessVertex per point and gluTessEndContour, and finally gluTessEndPolygon. The callbacks
    ''' fire during gluTessEndPolygon.
    ''' </summary>
    Public Declare Sub gluTessBeginPolygon Lib "Glu32.dll" (ByVal tess As IntPtr, ByVal polygonData As IntPtr)
    Public Declare Sub gluTessBeginContour Lib "Glu32.dll" (ByVal tess As IntPtr)
    ''' <summary>
    ''' GLU keeps both pointers until gluTessEndPolygon and passes data back to the vertex callback,
    ''' so both arrays must stay pinned past this call.
    ''' </summary>
    Public Declare Sub gluTessVertex Lib "Glu32.dll" (ByVal tess As IntPtr, ByVal coords As Double(), ByVal data As Double())
    Public Declare Sub gluTessEndContour Lib "Glu32.dll" (ByVal tess As IntPtr)
    Public Declare Sub gluTessEndPolygon Lib "Glu32.dll" (ByVal tess As IntPtr)
    ''' <summary>
    ''' which takes a TessProperty code. For the winding rule, value is one of the TessWinding codes
    ''' converted to Double.
    ''' </summary>
    Public Declare Sub gluTessProperty Lib "Glu32.dll" (ByVal tess As IntPtr, ByVal which As Integer, ByVal value As Double)
    Public Declare Sub gluTessNormal Lib "Glu32.dll" (ByVal tess As IntPtr, ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Public Declare Sub gluGetTessProperty Lib "Glu32.dll" (ByVal tess As IntPtr, ByVal which As Integer, ByRef value As Double)
    Public Declare Function gluNewNurbsRenderer Lib "Glu32.dll" () As IntPtr
    Public Declare Sub gluDeleteNurbsRenderer Lib "Glu32.dll" (ByVal nobj As IntPtr)
    Public Declare Sub gluBeginSurface Lib "Glu32.dll" (ByVal nobj As IntPtr)
    Public Declare Sub gluBeginCurve Lib "Glu32.dll" (ByVal nobj As IntPtr)
    Public Declare Sub gluEndCurve Lib "Glu32.dll" (ByVal nobj As IntPtr)
    Public Declare Sub gluEndSurface Lib "Glu32.dll" (ByVal nobj As IntPtr)
    Public Declare Sub gluBeginTrim Lib "Glu32.dll" (ByVal nobj As IntPtr)
    Public Declare Sub gluEndTrim Lib "Glu32.dll" (ByVal nobj As IntPtr)
    Public Declare Sub gluPwlCurve Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal count As Integer, ByRef array As Single, ByVal stride As Integer, ByVal type As UInteger)
    ''' <summary>
    ''' nknots must equal the number of control points plus order. A cubic curve (order 4) with 4
    ''' control points needs 8 knots.
    ''' </summary>
    Public Declare Sub gluNurbsCurve Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal nknots As Integer, ByVal knot As Single(), ByVal stride As Integer, ByVal ctlarray As Single(), ByVal order As Integer, ByVal type As UInteger)
    Public Declare Sub gluNurbsSurface Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal sknot_count As Integer, ByVal sknot As Single(), ByVal tknot_count As Integer, ByVal tknot As Single(), ByVal s_stride As Integer, ByVal t_stride As Integer, ByVal ctlarray As Single(), ByVal sorder As Integer, ByVal torder As Integer, ByVal type As UInteger)
    Public Declare Sub gluLoadSamplingMatrices Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal modelMatrix As Single(), ByVal projMatrix As Single(), ByVal viewport As Integer())
    Public Declare Sub gluNurbsProperty Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal [property] As Integer, ByVal value As Single)
    Public Declare Sub gluGetNurbsProperty Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal [property] As Integer, ByRef value As Single)

    ''' <summary>
    ''' The delegate must stay reachable for as long as the tessellator may call it. The marshaler
    ''' hands GLU a thunk that becomes invalid once the delegate is collected. which must match the
    ''' delegate shape, for example TessCallback.GLU_TESS_VERTEX with VertexCallbackDelegate.
    ''' </summary>
    Public Declare Sub gluTessCallback Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal which As Integer, ByVal fn As GL.VertexCallbackDelegate)
    Public Declare Sub gluTessCallback Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal which As Integer, ByVal fn As GL.BeginCallbackDelegate)
    Public Declare Sub gluTessCallback Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal which As Integer, ByVal fn As GL.EndCallbackDelegat)
    Public Declare Sub gluTessCallback Lib "Glu32.dll" (ByVal nobj As IntPtr, ByVal which As Integer, ByVal fn As GL.ErrorCallbackDelegate)

    ''' <summary>
    ''' The signatures mirror the C callbacks. Begin receives the primitive mode, error receives a
    ''' GLU error code, and vertex receives the data pointer given to gluTessVertex.
    ''' </summary>
    Public Delegate Sub BeginCallbackDelegate(ByVal mode As Integer)
    Public Delegate Sub EdgeFlagCallbackDelegate(ByVal flag As Integer)
    Public Delegate Sub EndCallbackDelegat()
    Public Delegate Sub ErrorCallbackDelegate(ByVal code As Integer)
    Public Delegate Sub VertexCallbackDelegate(ByVal v As IntPtr)

    ''' <summary>
    ''' The WGL calls run in this order: GetDC, ChoosePixelFormat with an initialized descriptor,
    ''' SetPixelFormat, wglCreateContext and wglMakeCurrent. Then draw and call SwapBuffers to show
    ''' the back buffer of a double-buffered format.
    ''' </summary>
    Public Declare Function SwapBuffers Lib "gdi32.dll" (ByVal hdc As IntPtr) As Integer
    ''' <summary>
    ''' Returns a 1-based index of the closest matching format, or 0 on failure. The match is
    ''' approximate, so the granted bit depths can differ from the request.
    ''' </summary>
    Public Declare Function ChoosePixelFormat Lib "gdi32.dll" (ByVal hdc As IntPtr, ByRef ppfd As GL.PIXELFORMATDESCRIPTOR) As Integer
    ''' <summary>
    ''' A window's pixel format can be set only once. A later call with a different index fails.
    ''' </summary>
    Public Declare Function SetPixelFormat Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal iPixelFormat As Integer, ByRef ppfd As GL.PIXELFORMATDESCRIPTOR) As Integer
    ''' <summary>
    ''' Returns IntPtr.Zero on failure, for example when no pixel format has been set on hdc.
    ''' </summary>
    Public Declare Function wglCreateContext Lib "opengl32.dll" (ByVal hdc As IntPtr) As IntPtr
    ''' <summary>
    ''' Passing IntPtr.Zero for hglrc releases the current context, which must happen before
    ''' wglDeleteContext on a context current elsewhere.
    ''' </summary>
    Public Declare Function wglMakeCurrent Lib "opengl32.dll" (ByVal hdc As IntPtr, ByVal hglrc As IntPtr) As Integer
    Public Declare Function wglDeleteContext Lib "opengl32.dll" (ByVal hglrc As IntPtr) As Integer

    ''' <summary>
    ''' The DllImport attribute routes calls to the native export, so the empty body never runs. It
    ''' builds count display lists starting at listBase from glyphs first to first + count - 1 of
    ''' the font selected into deviceContext. With first 0, count 256 and listBase from
    ''' glGenLists(256), glListBase(listBase) plus glCallLists(n, GL_UNSIGNED_BYTE, bytes) draws a
    ''' byte string.
    ''' </summary>
    <DllImport("opengl32.dll", EntryPoint:="wglUseFontBitmaps", SetLastError:=True, BestFitMapping:=False, ThrowOnUnmappableChar:=False)> _
    Public Shared Sub wglUseFontBitmaps(ByVal deviceContext As IntPtr, ByVal first As Integer, ByVal count As Integer, ByVal listBase As Integer)
    End Sub

    Private Declare Function CreateDIBSection Lib "gdi32.dll" (ByVal hdc As Integer, ByRef pbmi As BITMAPINFO, ByVal iUsage As UInteger, ByRef ppvBits As Integer, ByVal hSection As Integer, ByVal dwOffset As UInteger) As Integer
    ''' <summary>
    ''' A GDI object still selected into a DC cannot be deleted. Restore the previous object with
    ''' SelectObject first, as GetGlyphShape does.
    ''' </summary>
    Public Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean
    Protected Declare Function CreateCompatibleDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As IntPtr

    Protected Declare Function DeleteDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As Boolean
    ''' <summary>
    ''' Returns the object previously selected, which must be selected back before the new object is
    ''' deleted.
    ''' </summary>
    Public Declare Function SelectObject Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    ''' <summary>
    ''' lpLogFont points to unmanaged memory holding a LogFont, for example filled with
    ''' Marshal.StructureToPtr.
    ''' </summary>
    Public Declare Function CreateFontIndirect Lib "gdi32.dll" (ByVal lpLogFont As IntPtr) As IntPtr
    Public Declare Function GetGlyphOutline Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal uChar As Integer, ByVal fuFormat As Integer, ByRef lpgm As GLYPHMETRICS, ByVal cbBuffer As Integer, ByVal lpBuffer As IntPtr, ByRef lpmat2 As MAT2) As Integer

    ''' <summary>
    ''' The empty body is replaced by the native GetGlyphOutlineW. ExactSpelling stops the marshaler
    ''' from trying other name variants, and SetLastError lets Marshal.GetLastWin32Error report why
    ''' a call returned GDI_ERROR.
    ''' </summary>
    <DllImport("GDI32.dll", _
               EntryPoint:="GetGlyphOutlineW", _
               CharSet:=CharSet.Unicode, _
               ExactSpelling:=True, _
               SetLastError:=True, _
               CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function GetGlyphOutlineW(ByVal hdc As IntPtr, _
                 ByVal uChar As UInteger, ByVal uFormat As UInteger, _
                 <Out()> ByRef lpgm As GLYPHMETRICS, ByVal cbBuffer As UInteger, _
                 ByVal lpvBuffer As IntPtr, _
                 ByRef lpmat2 As MAT2) As UInteger
    End Function 'GetGlyphOutlineW

    ''' <summary>
    ''' All five members carry the value 1, so they act as names only. Comparing or combining them
    ''' cannot tell one from another.
    ''' </summary>
    <Flags()> Enum Extensions As UInteger
        GL_EXT_vertex_array = 1
        GL_EXT_bgra = &H1
        GL_EXT_paletted_texture = &H1
        GL_WIN_swap_hint = &H1
        GL_WIN_draw_range_elements = &H1
    End Enum

    ''' <summary>
    ''' The numbers are identical to the core names in VertexArray: &amp;H8074 is both
    ''' GL_VERTEX_ARRAY_EXT and GL_VERTEX_ARRAY.
    ''' </summary>
    <Flags()> Enum ExVertexArray As UInteger 'Contants used in methods See documentation for help
        GL_VERTEX_ARRAY_EXT = &H8074
        GL_NORMAL_ARRAY_EXT = &H8075
        GL_COLOR_ARRAY_EXT = &H8076
        GL_INDEX_ARRAY_EXT = &H8077
        GL_TEXTURE_COORD_ARRAY_EXT = &H8078
        GL_EDGE_FLAG_ARRAY_EXT = &H8079
        GL_VERTEX_ARRAY_SIZE_EXT = &H807A
        GL_VERTEX_ARRAY_TYPE_EXT = &H807B
        GL_VERTEX_ARRAY_STRIDE_EXT = &H807C
        GL_VERTEX_ARRAY_COUNT_EXT = &H807D
        GL_NORMAL_ARRAY_TYPE_EXT = &H807E
        GL_NORMAL_ARRAY_STRIDE_EXT = &H807F
        GL_NORMAL_ARRAY_COUNT_EXT = &H8080
        GL_COLOR_ARRAY_SIZE_EXT = &H8081
        GL_COLOR_ARRAY_TYPE_EXT = &H8082
        GL_COLOR_ARRAY_STRIDE_EXT = &H8083
        GL_COLOR_ARRAY_COUNT_EXT = &H8084
        GL_INDEX_ARRAY_TYPE_EXT = &H8085
        GL_INDEX_ARRAY_STRIDE_EXT = &H8086
        GL_INDEX_ARRAY_COUNT_EXT = &H8087
        GL_TEXTURE_COORD_ARRAY_SIZE_EXT = &H8088
        GL_TEXTURE_COORD_ARRAY_TYPE_EXT = &H8089
        GL_TEXTURE_COORD_ARRAY_STRIDE_EXT = &H808A
        GL_TEXTURE_COORD_ARRAY_COUNT_EXT = &H808B
        GL_EDGE_FLAG_ARRAY_STRIDE_EXT = &H808C
        GL_EDGE_FLAG_ARRAY_COUNT_EXT = &H808D
        GL_VERTEX_ARRAY_POINTER_EXT = &H808E
        GL_NORMAL_ARRAY_POINTER_EXT = &H808F
        GL_COLOR_ARRAY_POINTER_EXT = &H8090
        GL_INDEX_ARRAY_POINTER_EXT = &H8091
        GL_TEXTURE_COORD_ARRAY_POINTER_EXT = &H8092
        GL_EDGE_FLAG_ARRAY_POINTER_EXT = &H8093
        GL_DOUBLE_EXT = &H140A
    End Enum

    'Contants used in methods See documentation for help
    <Flags()> Enum ExPalettedTexture As UInteger
        ''' <summary>
        ''' Codes for the paletted-texture color table. The GL_COLOR_INDEXn_EXT names give the
        ''' number of index bits per texel.
        ''' </summary>
        GL_COLOR_TABLE_FORMAT_EXT = &H80D8
        GL_COLOR_TABLE_WIDTH_EXT = &H80D9
        GL_COLOR_TABLE_RED_SIZE_EXT = &H80DA
        GL_COLOR_TABLE_GREEN_SIZE_EXT = &H80DB
        GL_COLOR_TABLE_BLUE_SIZE_EXT = &H80DC
        GL_COLOR_TABLE_ALPHA_SIZE_EXT = &H80DD
        GL_COLOR_TABLE_LUMINANCE_SIZE_EXT = &H80DE
        GL_COLOR_TABLE_INTENSITY_SIZE_EXT = &H80DF
        GL_COLOR_INDEX1_EXT = &H80E2
        GL_COLOR_INDEX2_EXT = &H80E3
        GL_COLOR_INDEX4_EXT = &H80E4
        GL_COLOR_INDEX8_EXT = &H80E5
        GL_COLOR_INDEX12_EXT = &H80E6
        GL_COLOR_INDEX16_EXT = &H80E7
    End Enum

    ''' <summary>
    ''' Query codes for glGetIntegerv; each returns one integer limit.
    ''' </summary>
    <Flags()> Enum WinDrawRangeElements As UInteger 'Contants used in methods See documentation for help
        GL_MAX_ELEMENTS_VERTICES_WIN = &H80E8
        GL_MAX_ELEMENTS_INDICES_WIN = &H80E9
    End Enum

    <Flags()> Enum WIN_specular_fog As UInteger 'Contants used in methods See documentation for help
        FOG_SPECULAR_TEXTURE_WIN = &H80EC
    End Enum

    <Flags()> Enum WIN_phong_shading As UInteger 'Contants used in methods See documentation for help
        GL_PHONG_WIN = &H80EA
        GL_PHONG_HINT_WIN = &H80EB
    End Enum

    ''' <summary>
    ''' True bit masks for glPushAttrib. GL_ALL_ATTRIB_BITS = &amp;HFFFFF sets bits 0 to 19,
    ''' covering every listed group up to GL_SCISSOR_BIT (&amp;H80000).
    ''' </summary>
    <Flags()> Enum AttribMask As UInteger 'Contants used in methods See documentation for help
        GL_CURRENT_BIT = &H1
        GL_POINT_BIT = &H2
        GL_LINE_BIT = &H4
        GL_POLYGON_BIT = &H8
        GL_POLYGON_STIPPLE_BIT = &H10
        GL_PIXEL_MODE_BIT = &H20
        GL_LIGHTING_BIT = &H40
        GL_FOG_BIT = &H80
        GL_DEPTH_BUFFER_BIT = &H100
        GL_ACCUM_BUFFER_BIT = &H200
        GL_STENCIL_BUFFER_BIT = &H400
        GL_VIEWPORT_BIT = &H800
        GL_TRANSFORM_BIT = &H1000
        GL_ENABLE_BIT = &H2000
        GL_COLOR_BUFFER_BIT = &H4000
        GL_HINT_BIT = &H8000
        GL_EVAL_BIT = &H10000
        GL_LIST_BIT = &H20000
        GL_TEXTURE_BIT = &H40000
        GL_SCISSOR_BIT = &H80000
        GL_ALL_ATTRIB_BITS = &HFFFFF
    End Enum

    'Contants used in methods See documentation for help
    <Flags()> Enum ClientAttribMask As UInteger
        ''' <summary>
        ''' The UI suffix is needed: a bare &amp;HFFFFFFFF in Visual Basic is the Integer -1 and
        ''' does not fit an unsigned enum.
        ''' </summary>
        GL_CLIENT_PIXEL_STORE_BIT = &H1
        GL_CLIENT_VERTEX_ARRAY_BIT = &H2
        GL_CLIENT_ALL_ATTRIB_BITS = &HFFFFFFFFUI
    End Enum

    ''' <summary>
    ''' Operation codes for glAccum, passed one at a time and never OR-ed.
    ''' </summary>
    <Flags()> Enum AccumOp As UInteger 'Contants used in methods See documentation for help
        GL_ACCUM = &H100
        GL_LOAD = &H101
        GL_RETURN = &H102
        GL_MULT = &H103
        GL_ADD = &H104
    End Enum

    ''' <summary>
    ''' The eight comparison codes run consecutively from &amp;H200 to &amp;H207. The same set
    ''' serves glAlphaFunc, glDepthFunc and glStencilFunc.
    ''' </summary>
    <Flags()> Enum AlphaFunctions As UInteger 'Contants used in methods See documentation for help
        GL_NEVER = &H200
        GL_LESS = &H201
        GL_EQUAL = &H202
        GL_LEQUAL = &H203
        GL_GREATER = &H204
        GL_NOTEQUAL = &H205
        GL_GEQUAL = &H206
        GL_ALWAYS = &H207
    End Enum

    <Flags()> Enum OpenGLVersionIdentifier As UInteger 'Contants used in methods See documentation for help
        GL_VERSION_1_1 = &H1
    End Enum

    ''' <summary>
    ''' Query names for the glGet*v family. Many also work as capabilities for glEnable and
    ''' glIsEnabled, for example GL_DEPTH_TEST.
    ''' </summary>
    <Flags()> Enum GetTarget As UInteger 'Contants used in methods See documentation for help
        GL_CURRENT_COLOR = &HB00
        GL_CURRENT_INDEX = &HB01
        GL_CURRENT_NORMAL = &HB02
        GL_CURRENT_TEXTURE_COORDS = &HB03
        GL_CURRENT_RASTER_COLOR = &HB04
        GL_CURRENT_RASTER_INDEX = &HB05
        GL_CURRENT_RASTER_TEXTURE_COORDS = &HB06
        GL_CURRENT_RASTER_POSITION = &HB07
        GL_CURRENT_RASTER_POSITION_VALID = &HB08
        GL_CURRENT_RASTER_DISTANCE = &HB09
        GL_POINT_SMOOTH = &HB10
        GL_POINT_SIZE = &HB11
        GL_POINT_SIZE_RANGE = &HB12
        GL_POINT_SIZE_GRANULARITY = &HB13
        GL_LINE_SMOOTH = &HB20
        GL_LINE_WIDTH = &HB21
        GL_LINE_WIDTH_RANGE = &HB22
        GL_LINE_WIDTH_GRANULARITY = &HB23
        GL_LINE_STIPPLE = &HB24
        GL_LINE_STIPPLE_PATTERN = &HB25
        GL_LINE_STIPPLE_REPEAT = &HB26
        GL_LIST_MODE = &HB30
        GL_MAX_LIST_NESTING = &HB31
        GL_LIST_BASE = &HB32
        GL_LIST_INDEX = &HB33
        GL_POLYGON_MODE = &HB40
        GL_POLYGON_SMOOTH = &HB41
        GL_POLYGON_STIPPLE = &HB42
        GL_EDGE_FLAG = &HB43
        GL_CULL_FACE = &HB44
        GL_CULL_FACE_MODE = &HB45
        GL_FRONT_FACE = &HB46
        GL_LIGHTING = &HB50
        GL_LIGHT_MODEL_LOCAL_VIEWER = &HB51
        GL_LIGHT_MODEL_TWO_SIDE = &HB52
        GL_LIGHT_MODEL_AMBIENT = &HB53
        GL_SHADE_MODEL = &HB54
        GL_COLOR_MATERIAL_FACE = &HB55
        GL_COLOR_MATERIAL_PARAMETER = &HB56
        GL_COLOR_MATERIAL = &HB57
        GL_FOG = &HB60
        GL_FOG_INDEX = &HB61
        GL_FOG_DENSITY = &HB62
        GL_FOG_START = &HB63
        GL_FOG_END = &HB64
        GL_FOG_MODE = &HB65
        GL_FOG_COLOR = &HB66
        GL_DEPTH_RANGE = &HB70
        GL_DEPTH_TEST = &HB71
        GL_DEPTH_WRITEMASK = &HB72
        GL_DEPTH_CLEAR_VALUE = &HB73
        GL_DEPTH_FUNC = &HB74
        GL_ACCUM_CLEAR_VALUE = &HB80
        GL_STENCIL_TEST = &HB90
        GL_STENCIL_CLEAR_VALUE = &HB91
        GL_STENCIL_FUNC = &HB92
        GL_STENCIL_VALUE_MASK = &HB93
        GL_STENCIL_FAIL = &HB94
        GL_STENCIL_PASS_DEPTH_FAIL = &HB95
        GL_STENCIL_PASS_DEPTH_PASS = &HB96
        GL_STENCIL_REF = &HB97
        GL_STENCIL_WRITEMASK = &HB98
        GL_MATRIX_MODE = &HBA0
        GL_NORMALIZE = &HBA1
        ''' <summary>
        ''' Returns four integers: x, y, width, height, as gluPickMatrix and gluProject expect.
        ''' </summary>
        GL_VIEWPORT = &HBA2
        GL_MODELVIEW_STACK_DEPTH = &HBA3
        GL_PROJECTION_STACK_DEPTH = &HBA4
        GL_TEXTURE_STACK_DEPTH = &HBA5
        ''' <summary>
        ''' Each matrix query returns 16 values in column-major order.
        ''' </summary>
        GL_MODELVIEW_MATRIX = &HBA6
        GL_PROJECTION_MATRIX = &HBA7
        GL_TEXTURE_MATRIX = &HBA8
        GL_ATTRIB_STACK_DEPTH = &HBB0
        GL_CLIENT_ATTRIB_STACK_DEPTH = &HBB1
        GL_ALPHA_TEST = &HBC0
        GL_ALPHA_TEST_FUNC = &HBC1
        GL_ALPHA_TEST_REF = &HBC2
        GL_DITHER = &HBD0
        GL_BLEND_DST = &HBE0
        GL_BLEND_SRC = &HBE1
        GL_BLEND = &HBE2
        GL_LOGIC_OP_MODE = &HBF0
        GL_INDEX_LOGIC_OP = &HBF1
        GL_COLOR_LOGIC_OP = &HBF2
        GL_AUX_BUFFERS = &HC00
        GL_DRAW_BUFFER = &HC01
        GL_READ_BUFFER = &HC02
        GL_SCISSOR_BOX = &HC10
        GL_SCISSOR_TEST = &HC11
        GL_INDEX_CLEAR_VALUE = &HC20
        GL_INDEX_WRITEMASK = &HC21
        GL_COLOR_CLEAR_VALUE = &HC22
        GL_COLOR_WRITEMASK = &HC23
        GL_INDEX_MODE = &HC30
        GL_RGBA_MODE = &HC31
        GL_DOUBLEBUFFER = &HC32
        GL_STEREO = &HC33
        GL_RENDER_MODE = &HC40
        GL_PERSPECTIVE_CORRECTION_HINT = &HC50
        GL_POINT_SMOOTH_HINT = &HC51
        GL_LINE_SMOOTH_HINT = &HC52
        GL_POLYGON_SMOOTH_HINT = &HC53
        GL_FOG_HINT = &HC54
        GL_TEXTURE_GEN_S = &HC60
        GL_TEXTURE_GEN_T = &HC61
        GL_TEXTURE_GEN_R = &HC62
        GL_TEXTURE_GEN_Q = &HC63
        GL_PIXEL_MAP_I_TO_I = &HC70
        GL_PIXEL_MAP_S_TO_S = &HC71
        GL_PIXEL_MAP_I_TO_R = &HC72
        GL_PIXEL_MAP_I_TO_G = &HC73
        GL_PIXEL_MAP_I_TO_B = &HC74
        GL_PIXEL_MAP_I_TO_A = &HC75
        GL_PIXEL_MAP_R_TO_R = &HC76
        GL_PIXEL_MAP_G_TO_G = &HC77
        GL_PIXEL_MAP_B_TO_B = &HC78
        GL_PIXEL_MAP_A_TO_A = &HC79
        GL_PIXEL_MAP_I_TO_I_SIZE = &HCB0
        GL_PIXEL_MAP_S_TO_S_SIZE = &HCB1
        GL_PIXEL_MAP_I_TO_R_SIZE = &HCB2
        GL_PIXEL_MAP_I_TO_G_SIZE = &HCB3
        GL_PIXEL_MAP_I_TO_B_SIZE = &HCB4
        GL_PIXEL_MAP_I_TO_A_SIZE = &HCB5
        GL_PIXEL_MAP_R_TO_R_SIZE = &HCB6
        GL_PIXEL_MAP_G_TO_G_SIZE = &HCB7
        GL_PIXEL_MAP_B_TO_B_SIZE = &HCB8
        GL_PIXEL_MAP_A_TO_A_SIZE = &HCB9
        GL_UNPACK_SWAP_BYTES = &HCF0
        GL_UNPACK_LSB_FIRST = &HCF1
        GL_UNPACK_ROW_LENGTH = &HCF2
        GL_UNPACK_SKIP_ROWS = &HCF3
        GL_UNPACK_SKIP_PIXELS = &HCF4
        GL_UNPACK_ALIGNMENT = &HCF5
        GL_PACK_SWAP_BYTES = &HD00
        GL_PACK_LSB_FIRST = &HD01
        GL_PACK_ROW_LENGTH = &HD02
        GL_PACK_SKIP_ROWS = &HD03
        GL_PACK_SKIP_PIXELS = &HD04
        GL_PACK_ALIGNMENT = &HD05
        GL_MAP_COLOR = &HD10
        GL_MAP_STENCIL = &HD11
        GL_INDEX_SHIFT = &HD12
        GL_INDEX_OFFSET = &HD13
        GL_RED_SCALE = &HD14
        GL_RED_BIAS = &HD15
        GL_ZOOM_X = &HD16
        GL_ZOOM_Y = &HD17
        GL_GREEN_SCALE = &HD18
        GL_GREEN_BIAS = &HD19
        GL_BLUE_SCALE = &HD1A
        GL_BLUE_BIAS = &HD1B
        GL_ALPHA_SCALE = &HD1C
        GL_ALPHA_BIAS = &HD1D
        GL_DEPTH_SCALE = &HD1E
        GL_DEPTH_BIAS = &HD1F
        GL_MAX_EVAL_ORDER = &HD30
        GL_MAX_LIGHTS = &HD31
        GL_MAX_CLIP_PLANES = &HD32
        GL_MAX_TEXTURE_SIZE = &HD33
        GL_MAX_PIXEL_MAP_TABLE = &HD34
        GL_MAX_ATTRIB_STACK_DEPTH = &HD35
        GL_MAX_MODELVIEW_STACK_DEPTH = &HD36
        GL_MAX_NAME_STACK_DEPTH = &HD37
        GL_MAX_PROJECTION_STACK_DEPTH = &HD38
        GL_MAX_TEXTURE_STACK_DEPTH = &HD39
        GL_MAX_VIEWPORT_DIMS = &HD3A
        GL_MAX_CLIENT_ATTRIB_STACK_DEPTH = &HD3B
        GL_SUBPIXEL_BITS = &HD50
        GL_INDEX_BITS = &HD51
        GL_RED_BITS = &HD52
        GL_GREEN_BITS = &HD53
        GL_BLUE_BITS = &HD54
        GL_ALPHA_BITS = &HD55
        GL_DEPTH_BITS = &HD56
        GL_STENCIL_BITS = &HD57
        GL_ACCUM_RED_BITS = &HD58
        GL_ACCUM_GREEN_BITS = &HD59
        GL_ACCUM_BLUE_BITS = &HD5A
        GL_ACCUM_ALPHA_BITS = &HD5B
        GL_NAME_STACK_DEPTH = &HD70
        GL_AUTO_NORMAL = &HD80
        GL_MAP1_COLOR_4 = &HD90
        GL_MAP1_INDEX = &HD91
        GL_MAP1_NORMAL = &HD92
        GL_MAP1_TEXTURE_COORD_1 = &HD93
        GL_MAP1_TEXTURE_COORD_2 = &HD94
        GL_MAP1_TEXTURE_COORD_3 = &HD95
        GL_MAP1_TEXTURE_COORD_4 = &HD96
        GL_MAP1_VERTEX_3 = &HD97
        GL_MAP1_VERTEX_4 = &HD98
        GL_MAP2_COLOR_4 = &HDB0
        GL_MAP2_INDEX = &HDB1
        GL_MAP2_NORMAL = &HDB2
        GL_MAP2_TEXTURE_COORD_1 = &HDB3
        GL_MAP2_TEXTURE_COORD_2 = &HDB4
        GL_MAP2_TEXTURE_COORD_3 = &HDB5
        GL_MAP2_TEXTURE_COORD_4 = &HDB6
        GL_MAP2_VERTEX_3 = &HDB7
        GL_MAP2_VERTEX_4 = &HDB8
        GL_MAP1_GRID_DOMAIN = &HDD0
        GL_MAP1_GRID_SEGMENTS = &HDD1
        GL_MAP2_GRID_DOMAIN = &HDD2
        GL_MAP2_GRID_SEGMENTS = &HDD3
        GL_TEXTURE_1D = &HDE0
        GL_TEXTURE_2D = &HDE1
        GL_FEEDBACK_BUFFER_POINTER = &HDF0
        GL_FEEDBACK_BUFFER_SIZE = &HDF1
        GL_FEEDBACK_BUFFER_TYPE = &HDF2
        GL_SELECTION_BUFFER_POINTER = &HDF3
        GL_SELECTION_BUFFER_SIZE = &HDF4
    End Enum

    ''' <summary>
    ''' For GL_POSITION, the fourth component chooses the light type: w = 0 makes a directional
    ''' light, w = 1 a positional one. The position is transformed by the modelview matrix current
    ''' at the time it is set.
    ''' </summary>
    <Flags()> Enum LightParameter As UInteger 'Contants used in methods See documentation for help
        GL_AMBIENT = &H1200
        GL_DIFFUSE = &H1201
        GL_SPECULAR = &H1202
        GL_POSITION = &H1203
        GL_SPOT_DIRECTION = &H1204
        GL_SPOT_EXPONENT = &H1205
        ''' <summary>
        ''' Accepts 0 to 90 degrees, or 180 to switch the spotlight off.
        ''' </summary>
        GL_SPOT_CUTOFF = &H1206
        GL_CONSTANT_ATTENUATION = &H1207
        GL_LINEAR_ATTENUATION = &H1208
        GL_QUADRATIC_ATTENUATION = &H1209
    End Enum

    <Flags()> Enum LightName As UInteger 'Contants used in methods See documentation for help
        GL_LIGHT0 = &H4000
        GL_LIGHT1 = &H4001
        GL_LIGHT2 = &H4002
        GL_LIGHT3 = &H4003
        GL_LIGHT4 = &H4004
        GL_LIGHT5 = &H4005
        GL_LIGHT6 = &H4006
        GL_LIGHT7 = &H4007
    End Enum

    ''' <summary>
    ''' Element-type codes. The GL_2_BYTES to GL_4_BYTES entries are used only by glCallLists for
    ''' multi-byte list names.
    ''' </summary>
    <Flags()> Enum DataType As UInteger 'Contants used in methods See documentation for help
        GL_BYTE = &H1400
        GL_UNSIGNED_BYTE = &H1401
        GL_SHORT = &H1402
        GL_UNSIGNED_SHORT = &H1403
        GL_INT = &H1404
        GL_UNSIGNED_INT = &H1405
        GL_FLOAT = &H1406
        GL_2_BYTES = &H1407
        GL_3_BYTES = &H1408
        GL_4_BYTES = &H1409
        GL_DOUBLE = &H140A
    End Enum

    ''' <summary>
    ''' Source-only factors. The values in BlendingFactorDest serve either side.
    ''' glBlendFunc(GL_SRC_ALPHA, GL_ONE_MINUS_SRC_ALPHA) gives src*a + dst*(1 - a): with a = 0.25,
    ''' src 1 and dst 0, the result is 0.25.
    ''' </summary>
    <Flags()> Enum BlendingFactorSrc As UInteger 'Contants used in methods See documentation for help
        GL_DST_COLOR = &H306
        GL_ONE_MINUS_DST_COLOR = &H307
        GL_SRC_ALPHA_SATURATE = &H308
    End Enum

    ''' <summary>
    ''' Bits for glClear. clrColorBufferBit Or clrDepthBufferBit = &amp;H4100 clears both buffers
    ''' together.
    ''' </summary>
    <Flags()> Enum ClearConstants As UInteger 'Contants used in methods See documentation for help
        clrAccumBufferBit = &H200
        clrColorBufferBit = &H4000
        clrDepthBufferBit = &H100
        clrStencilBufferBit = &H400
    End Enum

    ''' <summary>
    ''' The depth offset is factor * slope + r * units, where r is the smallest resolvable depth
    ''' step. It applies only while the matching GL_POLYGON_OFFSET_* capability is enabled.
    ''' </summary>
    <Flags()> Enum PolygonOffset As UInteger 'Contants used in methods See documentation for help
        GL_POLYGON_OFFSET_FACTOR = &H8038
        GL_POLYGON_OFFSET_UNITS = &H2A00
        GL_POLYGON_OFFSET_POINT = &H2A01
        GL_POLYGON_OFFSET_LINE = &H2A02
        GL_POLYGON_OFFSET_FILL = &H8037
    End Enum

    <Flags()> Enum BlendingFactorDest As UInteger 'Contants used in methods See documentation for help
        GL_ZERO = 0
        GL_ONE = &H1
        GL_SRC_COLOR = &H300
        GL_ONE_MINUS_SRC_COLOR = &H301
        GL_SRC_ALPHA = &H302
        GL_ONE_MINUS_SRC_ALPHA = &H303
        GL_DST_ALPHA = &H304
        GL_ONE_MINUS_DST_ALPHA = &H305
    End Enum

    ''' <summary>
    ''' Plane n is &amp;H3000 + n. Each plane needs glClipPlane for its equation and glEnable to
    ''' take effect.
    ''' </summary>
    <Flags()> Enum ClipPlaneName As UInteger 'Contants used in methods See documentation for help
        GL_CLIP_PLANE0 = &H3000
        GL_CLIP_PLANE1 = &H3001
        GL_CLIP_PLANE2 = &H3002
        GL_CLIP_PLANE3 = &H3003
        GL_CLIP_PLANE4 = &H3004
        GL_CLIP_PLANE5 = &H3005
    End Enum

    ''' <summary>
    ''' Buffer selectors for glDrawBuffer and glReadBuffer. GL_BACK is the usual target with a
    ''' double-buffered pixel format.
    ''' </summary>
    <Flags()> Enum DrawBufferMode As UInteger 'Contants used in methods See documentation for help
        GL_NONE = 0
        GL_FRONT_LEFT = &H400
        GL_FRONT_RIGHT = &H401
        GL_BACK_LEFT = &H402
        GL_BACK_RIGHT = &H403
        GL_FRONT = &H404
        GL_BACK = &H405
        GL_LEFT = &H406
        GL_RIGHT = &H407
        GL_FRONT_AND_BACK = &H408
        GL_AUX0 = &H409
        GL_AUX1 = &H40A
        GL_AUX2 = &H40B
        GL_AUX3 = &H40C
    End Enum

    'Contants used in methods See documentation for help
    <Flags()> Enum GL_Boolean As UInteger
        ''' <summary>
        ''' GL_TRUE is 1 and GL_FALSE is 0. A returned GLboolean should still be tested against 0
        ''' rather than 1.
        ''' </summary>
        GL_TRUE = &H1
        GL_FALSE = 0
    End Enum

    <Flags()> Enum GLU_Boolean As UInteger 'Contants used in methods See documentation for help
        GLU_TRUE = &H1
        GLU_FALSE = 0
    End Enum

    ''' <summary>
    ''' Values returned by glGetError. GL_NO_ERROR (0) means the error queue is empty.
    ''' </summary>
    <Flags()> Enum ErrorCode As UInteger 'Contants used in methods See documentation for help
        GL_NO_ERROR = 0
        GL_INVALID_ENUM = &H500
        GL_INVALID_VALUE = &H501
        GL_INVALID_OPERATION = &H502
        GL_STACK_OVERFLOW = &H503
        GL_STACK_UNDERFLOW = &H504
        GL_OUT_OF_MEMORY = &H505
    End Enum

    ''' <summary>
    ''' GLU error codes, far above the core range, so they cannot be confused with ErrorCode values.
    ''' </summary>
    <Flags()> Enum Errors As UInteger 'Contants used in methods See documentation for help
        GLU_INVALID_ENUM = &H18A24
        GLU_INVALID_VALUE = &H18A25
        GLU_OUT_OF_MEMORY = &H18A26
        GLU_INCOMPATIBLE_GL_VERSION = &H18A27
    End Enum

    <Flags()> Enum PixelCopyType As UInteger 'Contants used in methods See documentation for help
        GL_COLOR = &H1800
        GL_DEPTH = &H1801
        GL_STENCIL = &H1802
    End Enum

    ''' <summary>
    ''' GL_CCW is the default. It decides which side counts as front for culling and two-sided
    ''' lighting.
    ''' </summary>
    <Flags()> Enum FrontFaceDirection As UInteger 'Contants used in methods See documentation for help
        GL_CW = &H900
        GL_CCW = &H901
    End Enum

    ''' <summary>
    ''' Exponential fog modes. Linear fog uses GL_LINEAR (&amp;H2601), declared at the top.
    ''' </summary>
    <Flags()> Enum FogMode As UInteger 'Contants used in methods See documentation for help
        GL_EXP = &H800
        GL_EXP2 = &H801
    End Enum

    <Flags()> Enum StencilOp As UInteger 'Contants used in methods See documentation for help
        GL_KEEP = &H1E00
        GL_REPLACE = &H1E01
        GL_INCR = &H1E02
        GL_DECR = &H1E03
    End Enum

    ''' <summary>
    ''' Modes for glNewList; see glNewList above.
    ''' </summary>
    <Flags()> Enum ListMode As UInteger 'Contants used in methods See documentation for help
        GL_COMPILE = &H1300
        GL_COMPILE_AND_EXECUTE = &H1301
    End Enum

    <Flags()> Enum HintMode As UInteger 'Contants used in methods See documentation for help
        GL_DONT_CARE = &H1100
        GL_FASTEST = &H1101
        GL_NICEST = &H1102
    End Enum

    'Contants used in methods See documentation for help
    <Flags()> Enum FeedBackToken As UInteger
        ''' <summary>
        ''' These codes appear as float values in a feedback buffer. Convert the float to an integer
        ''' before comparing it with them.
        ''' </summary>
        GL_PASS_THROUGH_TOKEN = &H700
        GL_POINT_TOKEN = &H701
        GL_LINE_TOKEN = &H702
        GL_POLYGON_TOKEN = &H703
        GL_BITMAP_TOKEN = &H704
        GL_DRAW_PIXEL_TOKEN = &H705
        GL_COPY_PIXEL_TOKEN = &H706
        GL_LINE_RESET_TOKEN = &H707
    End Enum

    <Flags()> Enum TextureEnvTarget As UInteger 'Contants used in methods See documentation for help
        GL_TEXTURE_ENV = &H2300
    End Enum

    <Flags()> Enum TextureEnvMode As UInteger 'Contants used in methods See documentation for help
        GL_MODULATE = &H2100
        GL_DECAL = &H2101
    End Enum

    <Flags()> Enum TextureMagFilter As UInteger 'Contants used in methods See documentation for help
        GL_NEAREST = &H2600
        GL_LINEAR = &H2601
    End Enum

    ''' <summary>
    ''' Vertex counts decide how many primitives are drawn. Six vertices give 2 triangles with
    ''' GL_TRIANGLES and 4 with GL_TRIANGLE_STRIP or GL_TRIANGLE_FAN (n - 2).
    ''' </summary>
    <Flags()> Enum BeginMode As UInteger 'Contants used in methods See documentation for help
        GL_POINTS = &H0
        GL_LINES = &H1
        GL_LINE_LOOP = &H2
        GL_LINE_STRIP = &H3
        GL_TRIANGLES = &H4
        GL_TRIANGLE_STRIP = &H5
        GL_TRIANGLE_FAN = &H6
        GL_QUADS = &H7
        GL_QUAD_STRIP = &H8
        GL_POLYGON = &H9
    End Enum

    ''' <summary>
    ''' Modes for automatic texture-coordinate generation, used with
    ''' TextureGenParameter.GL_TEXTURE_GEN_MODE and enabled per coordinate by GL_TEXTURE_GEN_S to
    ''' GL_TEXTURE_GEN_Q.
    ''' </summary>
    <Flags()> Enum TextureGenMode As UInteger 'Contants used in methods See documentation for help
        GL_EYE_LINEAR = &H2400
        GL_OBJECT_LINEAR = &H2401
        GL_SPHERE_MAP = &H2402
    End Enum

    <Flags()> Enum TextureGenParameter As UInteger 'Contants used in methods See documentation for help
        GL_TEXTURE_GEN_MODE = &H2500
        GL_OBJECT_PLANE = &H2501
        GL_EYE_PLANE = &H2502
    End Enum

    ''' <summary>
    ''' The 16 codes from &amp;H1500 to &amp;H150F cover every Boolean function of a source and a
    ''' destination bit. They take effect only while GL_COLOR_LOGIC_OP is enabled.
    ''' </summary>
    <Flags()> Enum LogicOp As UInteger 'Contants used in methods See documentation for help
        GL_CLEAR = &H1500
        GL_AND = &H1501
        GL_AND_REVERSE = &H1502
        GL_COPY = &H1503
        GL_AND_INVERTED = &H1504
        GL_NOOP = &H1505
        GL_XOR = &H1506
        GL_OR = &H1507
        GL_NOR = &H1508
        GL_EQUIV = &H1509
        GL_INVERT = &H150A
        GL_OR_REVERSE = &H150B
        GL_COPY_INVERTED = &H150C
        GL_OR_INVERTED = &H150D
        GL_NAND = &H150E
        GL_SET = &H150F
    End Enum

    ''' <summary>
    ''' GL_SHININESS takes an exponent from 0 to 128; larger values give a tighter highlight.
    ''' </summary>
    <Flags()> Enum MaterialParameter As UInteger 'Contants used in methods See documentation for help
        GL_EMISSION = &H1600
        GL_SHININESS = &H1601
        GL_AMBIENT_AND_DIFFUSE = &H1602
        GL_COLOR_INDEXES = &H1603
    End Enum

    <Flags()> Enum TextureEnvParameter As UInteger 'Contants used in methods See documentation for help
        GL_TEXTURE_ENV_MODE = &H2200
        GL_TEXTURE_ENV_COLOR = &H2201
    End Enum

    ''' <summary>
    ''' Tess switches to GL_FLAT while tessellating and restores GL_SMOOTH afterwards.
    ''' </summary>
    <Flags()> Enum ShadingModel As UInteger 'Contants used in methods See documentation for help
        GL_FLAT = &H1D00
        GL_SMOOTH = &H1D01
    End Enum

    <Flags()> Enum GetTextureParameter As UInteger 'Contants used in methods See documentation for help
        GL_TEXTURE_WIDTH = &H1000
        GL_TEXTURE_HEIGHT = &H1001
        GL_TEXTURE_INTERNAL_FORMAT = &H1003
        GL_TEXTURE_BORDER_COLOR = &H1004
        GL_TEXTURE_BORDER = &H1005
    End Enum

    ''' <summary>
    ''' Selects the stack that later matrix calls act on.
    ''' </summary>
    <Flags()> Enum MatrixMode As UInteger 'Contants used in methods See documentation for help
        GL_MODELVIEW = &H1700
        GL_PROJECTION = &H1701
        GL_TEXTURE = &H1702
    End Enum

    <Flags()> Enum TextureCoordName As UInteger 'Contants used in methods See documentation for help
        GL_S = &H2000
        GL_T = &H2001
        GL_R = &H2002
        GL_Q = &H2003
    End Enum

    <Flags()> Enum TextureObject As UInteger 'Contants used in methods See documentation for help
        GL_TEXTURE_PRIORITY = &H8066
        GL_TEXTURE_RESIDENT = &H8067
        GL_TEXTURE_BINDING_1D = &H8068
        GL_TEXTURE_BINDING_2D = &H8069
    End Enum

    ''' <summary>
    ''' The interleaved formats list their parts per vertex. GL_T2F_N3F_V3F holds 2 + 3 + 3 = 8
    ''' floats, so a tightly packed vertex occupies 32 bytes.
    ''' </summary>
    <Flags()> Enum VertexArray As UInteger 'Contants used in methods See documentation for help
        GL_VERTEX_ARRAY = &H8074
        GL_NORMAL_ARRAY = &H8075
        GL_COLOR_ARRAY = &H8076
        GL_INDEX_ARRAY = &H8077
        GL_TEXTURE_COORD_ARRAY = &H8078
        GL_EDGE_FLAG_ARRAY = &H8079
        GL_VERTEX_ARRAY_SIZE = &H807A
        GL_VERTEX_ARRAY_TYPE = &H807B
        GL_VERTEX_ARRAY_STRIDE = &H807C
        GL_NORMAL_ARRAY_TYPE = &H807E
        GL_NORMAL_ARRAY_STRIDE = &H807F
        GL_COLOR_ARRAY_SIZE = &H8081
        GL_COLOR_ARRAY_TYPE = &H8082
        GL_COLOR_ARRAY_STRIDE = &H8083
        GL_INDEX_ARRAY_TYPE = &H8085
        GL_INDEX_ARRAY_STRIDE = &H8086
        GL_TEXTURE_COORD_ARRAY_SIZE = &H8088
        GL_TEXTURE_COORD_ARRAY_TYPE = &H8089
        GL_TEXTURE_COORD_ARRAY_STRIDE = &H808A
        GL_EDGE_FLAG_ARRAY_STRIDE = &H808C
        GL_VERTEX_ARRAY_POINTER = &H808E
        GL_NORMAL_ARRAY_POINTER = &H808F
        GL_COLOR_ARRAY_POINTER = &H8090
        GL_INDEX_ARRAY_POINTER = &H8091
        GL_TEXTURE_COORD_ARRAY_POINTER = &H8092
        GL_EDGE_FLAG_ARRAY_POINTER = &H8093
        GL_V2F = &H2A20
        GL_V3F = &H2A21
        GL_C4UB_V2F = &H2A22
        GL_C4UB_V3F = &H2A23
        GL_C3F_V3F = &H2A24
        GL_N3F_V3F = &H2A25
        GL_C4F_N3F_V3F = &H2A26
        GL_T2F_V3F = &H2A27
        GL_T4F_V4F = &H2A28
        GL_T2F_C4UB_V3F = &H2A29
        GL_T2F_C3F_V3F = &H2A2A
        GL_T2F_N3F_V3F = &H2A2B
        GL_T2F_C4F_N3F_V3F = &H2A2C
        GL_T4F_C4F_N3F_V4F = &H2A2D
    End Enum

    ''' <summary>
    ''' Components per pixel: GL_RGB 3, GL_RGBA 4, GL_LUMINANCE 1, GL_LUMINANCE_ALPHA 2. Buffer
    ''' sizes for pixel transfers follow from these counts.
    ''' </summary>
    <Flags()> Enum PixelFormat As UInteger 'Contants used in methods See documentation for help
        GL_COLOR_INDEX = &H1900
        GL_STENCIL_INDEX = &H1901
        GL_DEPTH_COMPONENT = &H1902
        GL_RED = &H1903
        GL_GREEN = &H1904
        GL_BLUE = &H1905
        GL_ALPHA = &H1906
        GL_RGB = &H1907
        GL_RGBA = &H1908
        GL_LUMINANCE = &H1909
        GL_LUMINANCE_ALPHA = &H190A
    End Enum

    ''' <summary>
    ''' GL_2D returns 2 values per vertex in feedback and GL_3D returns 3.
    ''' </summary>
    <Flags()> Enum FeedBackMode As UInteger 'Contants used in methods See documentation for help
        GL_2D = &H600
        GL_3D = &H601
        GL_4D_COLOR = &H602
        GL_3D_COLOR_TEXTURE = &H603
        GL_4D_COLOR_TEXTURE = &H604
    End Enum

    <Flags()> Enum PixelType As UInteger 'Contants used in methods See documentation for help
        GL_BITMAP = &H1A00
    End Enum

    ''' <summary>
    ''' How polygons are rasterized, set per face with glPolygonMode.
    ''' </summary>
    <Flags()> Enum PolygonMode As UInteger 'Contants used in methods See documentation for help
        GL_POINT = &H1B00
        GL_LINE = &H1B01
        GL_FILL = &H1B02
    End Enum

    <Flags()> Enum TextureParameterName As UInteger 'Contants used in methods See documentation for help
        GL_TEXTURE_MAG_FILTER = &H2800
        GL_TEXTURE_MIN_FILTER = &H2801
        GL_TEXTURE_WRAP_S = &H2802
        GL_TEXTURE_WRAP_T = &H2803
    End Enum

    ''' <summary>
    ''' A mipmap filter needs a complete chain of levels, for example from gluBuild2DMipmaps, or the
    ''' texture is treated as incomplete.
    ''' </summary>
    <Flags()> Enum TextureMinFilter As UInteger 'Contants used in methods See documentation for help
        GL_NEAREST_MIPMAP_NEAREST = &H2700
        GL_LINEAR_MIPMAP_NEAREST = &H2701
        GL_NEAREST_MIPMAP_LINEAR = &H2702
        GL_LINEAR_MIPMAP_LINEAR = &H2703
    End Enum

    ''' <summary>
    ''' GL_REPEAT wraps coordinates outside 0..1. GL_CLAMP pins them to the edge.
    ''' </summary>
    <Flags()> Enum TextureWrapMode As UInteger 'Contants used in methods See documentation for help
        GL_CLAMP = &H2900
        GL_REPEAT = &H2901
    End Enum

    ''' <summary>
    ''' Normal generation modes for gluQuadricNormals.
    ''' </summary>
    <Flags()> Enum QuadricNormal As UInteger 'Contants used in methods See documentation for help
        GLU_SMOOTH = &H186A0
        GLU_FLAT = &H186A1
        GLU_NONE = &H186A2
    End Enum

    ''' <summary>
    ''' The _DATA variants also pass the polygonData pointer given to gluTessBeginPolygon. Tess
    ''' registers only the plain vertex, begin, end and error callbacks.
    ''' </summary>
    <Flags()> Enum TessCallback As UInteger 'Contants used in methods See documentation for help
        GLU_TESS_BEGIN = &H18704
        GLU_TESS_VERTEX = &H18705
        GLU_TESS_END = &H18706
        GLU_TESS_ERROR = &H18707
        GLU_TESS_EDGE_FLAG = &H18708
        GLU_TESS_COMBINE = &H18709
        GLU_TESS_BEGIN_DATA = &H1870A
        GLU_TESS_VERTEX_DATA = &H1870B
        GLU_TESS_END_DATA = &H1870C
        GLU_TESS_ERROR_DATA = &H1870D
        GLU_TESS_EDGE_FLAG_DATA = &H1870E
        GLU_TESS_COMBINE_DATA = &H1870F
    End Enum

    ''' <summary>
    ''' The named errors share their numbers with GLU_TESS_ERROR1 to 6 (for example &amp;H18737 is
    ''' both GLU_TESS_ERROR1 and GLU_TESS_MISSING_BEGIN_POLYGON), so ToString on such a value can
    ''' return either name.
    ''' </summary>
    <Flags()> Enum TessError As UInteger 'Contants used in methods See documentation for help
        GLU_TESS_ERROR1 = &H18737
        GLU_TESS_ERROR2 = &H18738
        GLU_TESS_ERROR3 = &H18739
        GLU_TESS_ERROR4 = &H1873A
        GLU_TESS_ERROR5 = &H1873B
        GLU_TESS_ERROR6 = &H1873C
        GLU_TESS_ERROR7 = &H1873D
        GLU_TESS_ERROR8 = &H1873E
        GLU_TESS_MISSING_BEGIN_POLYGON = &H18737
        GLU_TESS_MISSING_BEGIN_CONTOUR = &H18738
        GLU_TESS_MISSING_END_POLYGON = &H18739
        GLU_TESS_MISSING_END_CONTOUR = &H1873A
        GLU_TESS_COORD_TOO_LARGE = &H1873B
        GLU_TESS_NEED_COMBINE_CALLBACK = &H1873C
    End Enum

    <Flags()> Enum GLU_StringName As UInteger 'Contants used in methods See documentation for help
        GLU_VERSION = &H189C0
        GLU_EXTENSIONS = &H189C1
    End Enum

    ''' <summary>
    ''' Keys for gluTessProperty. The winding rule is the one that decides which regions are filled.
    ''' </summary>
    <Flags()> Enum TessProperty As UInteger 'Contants used in methods See documentation for help
        GLU_TESS_WINDING_RULE = &H1872C
        GLU_TESS_BOUNDARY_ONLY = &H1872D
        GLU_TESS_TOLERANCE = &H1872E
    End Enum

    ''' <summary>
    ''' With GLU_TESS_WINDING_ODD, a region enclosed by two contours has winding number 0 or 2,
    ''' which is even, so it is left empty. This is how the inner contour of a glyph such as O
    ''' becomes a hole.
    ''' </summary>
    <Flags()> Enum TessWinding As UInteger 'Contants used in methods See documentation for help
        GLU_TESS_WINDING_ODD = &H18722
        GLU_TESS_WINDING_NONZERO = &H18723
        GLU_TESS_WINDING_POSITIVE = &H18724
        GLU_TESS_WINDING_NEGATIVE = &H18725
        GLU_TESS_WINDING_ABS_GEQ_TWO = &H18726
    End Enum

    ''' <summary>
    ''' Values for GLU_SAMPLING_METHOD in gluNurbsProperty.
    ''' </summary>
    <Flags()> Enum NurbsSampling As UInteger 'Contants used in methods See documentation for help
        GLU_PATH_LENGTH = &H18777
        GLU_PARAMETRIC_ERROR = &H18778
        GLU_DOMAIN_DISTANCE = &H18779
    End Enum

    <Flags()> Enum NurbsTrim As UInteger 'Contants used in methods See documentation for help
        GLU_MAP1_TRIM_2 = &H18772
        GLU_MAP1_TRIM_3 = &H18773
    End Enum

    ''' <summary>
    ''' Keys for gluNurbsProperty and gluGetNurbsProperty. The values are passed as Single.
    ''' </summary>
    <Flags()> Enum NurbsProperty As UInteger 'Contants used in methods See documentation for help
        GLU_AUTO_LOAD_MATRIX = &H18768
        GLU_CULLING = &H18769
        GLU_SAMPLING_TOLERANCE = &H1876B
        GLU_DISPLAY_MODE = &H1876C
        GLU_PARAMETRIC_TOLERANCE = &H1876A
        GLU_SAMPLING_METHOD = &H1876D
        GLU_U_STEP = &H1876E
        GLU_V_STEP = &H1876F
    End Enum

    <Flags()> Enum NurbsOutline As UInteger 'Contants used in methods See documentation for help
        GLU_OUTLINE_POLYGON = &H18790
        GLU_OUTLINE_PATCH = &H18791
    End Enum

    ''' <summary>
    ''' Error n equals &amp;H1879A + n; for example, error 37 is &amp;H1879A + &amp;H25 =
    ''' &amp;H187BF.
    ''' </summary>
    <Flags()> Enum NurbsError As UInteger 'Contants used in methods See documentation for help
        GLU_NURBS_ERROR1 = &H1879B
        GLU_NURBS_ERROR2 = &H1879C
        GLU_NURBS_ERROR3 = &H1879D
        GLU_NURBS_ERROR4 = &H1879E
        GLU_NURBS_ERROR5 = &H1879F
        GLU_NURBS_ERROR6 = &H187A0
        GLU_NURBS_ERROR7 = &H187A1
        GLU_NURBS_ERROR8 = &H187A2
        GLU_NURBS_ERROR9 = &H187A3
        GLU_NURBS_ERROR10 = &H187A4
        GLU_NURBS_ERROR11 = &H187A5
        GLU_NURBS_ERROR12 = &H187A6
        GLU_NURBS_ERROR13 = &H187A7
        GLU_NURBS_ERROR14 = &H187A8
        GLU_NURBS_ERROR15 = &H187A9
        GLU_NURBS_ERROR16 = &H187AA
        GLU_NURBS_ERROR17 = &H187AB
        GLU_NURBS_ERROR18 = &H187AC
        GLU_NURBS_ERROR19 = &H187AD
        GLU_NURBS_ERROR20 = &H187AE
        GLU_NURBS_ERROR21 = &H187AF
        GLU_NURBS_ERROR22 = &H187B0
        GLU_NURBS_ERROR23 = &H187B1
        GLU_NURBS_ERROR24 = &H187B2
        GLU_NURBS_ERROR25 = &H187B3
        GLU_NURBS_ERROR26 = &H187B4
        GLU_NURBS_ERROR27 = &H187B5
        GLU_NURBS_ERROR28 = &H187B6
        GLU_NURBS_ERROR29 = &H187B7
        GLU_NURBS_ERROR30 = &H187B8
        LU_NURBS_ERROR31 = &H187B9
        GLU_NURBS_ERROR32 = &H187BA
        GLU_NURBS_ERROR33 = &H187BB
        GLU_NURBS_ERROR34 = &H187BC
        GLU_NURBS_ERROR35 = &H187BD
        GLU_NURBS_ERROR36 = &H187BE
        GLU_NURBS_ERROR37 = &H187BF
    End Enum

    ''' <summary>
    ''' Drawing styles for gluQuadricDrawStyle.
    ''' </summary>
    <Flags()> Enum QuadricDrawStyle As UInteger 'Contants used in methods See documentation for help
        GLU_POINT = &H186AA
        GLU_LINE = &H186AB
        GLU_FILL = &H186AC
        GLU_SILHOUETTE = &H186AD
    End Enum

    ''' <summary>
    ''' Same number as TessCallback.GLU_TESS_ERROR.
    ''' </summary>
    <Flags()> Enum NurbsCallback As UInteger 'Contants used in methods See documentation for help
        GLU_ERROR = &H18707
    End Enum

    ''' <summary>
    ''' Both members carry the value 1, so they act only as names.
    ''' </summary>
    <Flags()> Enum Version As UInteger 'Contants used in methods See documentation for help
        GLU_VERSION_1_1 = &H1
        GLU_VERSION_1_2 = &H1
    End Enum

    ''' <summary>
    ''' Whether quadric normals point away from the axis or toward it.
    ''' </summary>
    <Flags()> Enum QuadricOrientation As UInteger 'Contants used in methods See documentation for help
        GLU_OUTSIDE = &H186B4
        GLU_INSIDE = &H186B5
    End Enum

    ''' <summary>
    ''' Query codes for the driver's identification strings.
    ''' </summary>
    <Flags()> Enum GL_StringName As UInteger 'Contants used in methods See documentation for help
        GL_VENDOR = &H1F00
        GL_RENDERER = &H1F01
        GL_VERSION = &H1F02
        GL_EXTENSIONS = &H1F03
    End Enum

    ''' <summary>
    ''' Query kinds for glGetMapdv, glGetMapfv and glGetMapiv.
    ''' </summary>
    <Flags()> Enum GetMapTarget As UInteger 'Contants used in methods See documentation for help
        GL_COEFF = &HA00
        GL_ORDER = &HA01
        GL_DOMAIN = &HA02
    End Enum

    ''' <summary>
    ''' Modes for glRenderMode. Only GL_RENDER draws to the framebuffer.
    ''' </summary>
    <Flags()> Enum RenderingMode As UInteger 'Contants used in methods See documentation for help
        GL_RENDER = &H1C00
        GL_FEEDBACK = &H1C01
        GL_SELECT = &H1C02
    End Enum

    ''' <summary>
    ''' The same numbers as LightParameter under other names, so members of either enum can be
    ''' passed to glLightfv.
    ''' </summary>
    <Flags()> Enum glLightParameterConstants As UInteger 'Contants used in methods See documentation for help
        lpmAmbient = &H1200
        lpmDiffuse = &H1201
        lpmSpecular = &H1202
        lpmPosition = &H1203
        lpmSpotDirection = &H1204
        lpmSpotExponent = &H1205
        lpmSpotCutoff = &H1206
        lpmConstantAttenuation = &H1207
        lpmLinearAttenuation = &H1208
        lpmQuadraticAttenuation = &H1209
    End Enum

    ''' <summary>
    ''' The same numbers as LightName.
    ''' </summary>
    <Flags()> Enum glLightConstants As UInteger 'Contants used in methods See documentation for help
        ltLight0 = &H4000
        ltLight1 = &H4001
        ltLight2 = &H4002
        ltLight3 = &H4003
        ltLight4 = &H4004
        ltLight5 = &H4005
        ltLight6 = &H4006
        ltLight7 = &H4007
    End Enum

    ''' <summary>
    ''' Face selectors for glMaterial* and glColorMaterial.
    ''' </summary>
    <Flags()> Enum glFaceConstants As UInteger 'Contants used in methods See documentation for help
        faceBack = &H405
        faceFront = &H404
        faceFrontAndBack = &H408
    End Enum

    ''' <summary>
    ''' Material slots that glColorMaterial can bind to the current color. They take effect only
    ''' while GL_COLOR_MATERIAL is enabled.
    ''' </summary>
    <Flags()> Enum glColorMaterialModeConstants As UInteger 'Contants used in methods See documentation for help
        GL_Ambient = &H1200
        GL_AmbientAndDiffuse = &H1602
        GL_Diffuse = &H1201
        GL_Emmision = &H1600
        GL_Specular = &H1202
    End Enum

    ''' <summary>
    ''' Capabilities for glEnable and glDisable. The *Array members are switched with
    ''' glEnableClientState and glDisableClientState instead.
    ''' </summary>
    <Flags()> Enum glCapabilityConstants As UInteger 'Contants used in methods See documentation for help
        glcAlphaTest = &HBC0
        glcAutoNormal = &HD80
        glcBlend = &HBE2
        glcClipPlane0 = &H3000
        glcClipPlane1 = &H3001
        glcClipPlane2 = &H3002
        glcClipPlane3 = &H3003
        glcClipPlane4 = &H3004
        glcClipPlane5 = &H3005
        glcColorArray = &H8076
        glcColorLogicOp = &HBF2
        glcColorMaterial = &HB57
        glcCullFace = &HB44
        glcDepthTest = &HB71
        glcDither = &HBD0
        glcEdgeFlagArray = &H8079
        glcFog = &HB60
        glcIndexArray = &H8077
        glcIndexLogicOp = &HBF1
        glcLight0 = &H4000
        glcLight1 = &H4001
        glcLight2 = &H4002
        glcLight3 = &H4003
        glcLight4 = &H4004
        glcLight5 = &H4005
        glcLight6 = &H4006
        glcLight7 = &H4007
        glcLighting = &HB50
        glcLineSmooth = &HB20
        glcLineStipple = &HB24
        glcMap1Color4 = &HD90
        glcMap1Index = &HD91
        glcMap1Normal = &HD92
        glcMap1TextureCoord1 = &HD93
        glcMap1TextureCoord2 = &HD94
        glcMap1TextureCoord3 = &HD95
        glcMap1TextureCoord4 = &HD96
        glcMap1Vertex3 = &HD97
        glcMap1Vertex4 = &HD98
        glcMap2Color4 = &HDB0
        glcMap2Index = &HDB1
        glcMap2Normal = &HDB2
        glcMap2TextureCoord1 = &HDB3
        glcMap2TextureCoord2 = &HDB4
        glcMap2TextureCoord3 = &HDB5
        glcMap2TextureCoord4 = &HDB6
        glcMap2Vertex3 = &HDB7
        glcMap2Vertex4 = &HDB8
        glcNormalArray = &H8075
        glcNormalize = &HBA1
        glcPointSmooth = &HB10
        glcPolygonOffsetFill = &H8037
        glcPolygonOffsetLine = &H2A02
        glcPolygonOffsetPoint = &H2A01
        glcPolygonSmooth = &HB41
        glcPolygonStipple = &HB42
        glcScissorTest = &HC11
        glcStencilTest = &HB90
        glcTexture1D = &HDE0
        glcTexture2D = &HDE1
        glcTextureCoordArray = &H8078
        glcTextureGenQ = &HC63
        glcTextureGenR = &HC62
        glcTextureGenS = &HC60
        glcTextureGenT = &HC61
        glcVertexarray = &H8074
    End Enum

    ''' <summary>
    ''' Internal texture formats, where the name gives the bits per component: GL_RGB5_A1 stores 5 +
    ''' 5 + 5 + 1 = 16 bits per texel. GL_BGR_EXT (&amp;H80E0) matches the blue-green-red byte order
    ''' of 24-bit Windows bitmaps.
    ''' </summary>
    <Flags()> Enum Texture As UInteger 'Contants used in methods See documentation for help
        GL_ALPHA4 = &H803B
        GL_ALPHA8 = &H803C
        GL_ALPHA12 = &H803D
        GL_ALPHA16 = &H803E
        GL_LUMINANCE4 = &H803F
        GL_LUMINANCE8 = &H8040
        GL_LUMINANCE12 = &H8041
        GL_LUMINANCE16 = &H8042
        GL_LUMINANCE4_ALPHA4 = &H8043
        GL_LUMINANCE6_ALPHA2 = &H8044
        GL_LUMINANCE8_ALPHA8 = &H8045
        GL_LUMINANCE12_ALPHA4 = &H8046
        GL_LUMINANCE12_ALPHA12 = &H8047
        GL_LUMINANCE16_ALPHA16 = &H8048
        GL_INTENSITY = &H8049
        GL_INTENSITY4 = &H804A
        GL_INTENSITY8 = &H804B
        GL_INTENSITY12 = &H804C
        GL_INTENSITY16 = &H804D
        GL_R3_G3_B2 = &H2A10
        GL_RGB4 = &H804F
        GL_RGB5 = &H8050
        GL_RGB8 = &H8051
        GL_RGB10 = &H8052
        GL_RGB12 = &H8053
        GL_RGB16 = &H8054
        GL_RGBA2 = &H8055
        GL_RGBA4 = &H8056
        GL_RGB5_A1 = &H8057
        GL_RGBA8 = &H8058
        GL_RGB10_A2 = &H8059
        GL_RGBA12 = &H805A
        GL_RGBA16 = &H805B
        GL_TEXTURE_RED_SIZE = &H805C
        GL_TEXTURE_GREEN_SIZE = &H805D
        GL_TEXTURE_BLUE_SIZE = &H805E
        GL_TEXTURE_ALPHA_SIZE = &H805F
        GL_TEXTURE_LUMINANCE_SIZE = &H8060
        GL_TEXTURE_INTENSITY_SIZE = &H8061
        GL_PROXY_TEXTURE_1D = &H8063
        GL_PROXY_TEXTURE_2D = &H8064
        GL_BGR_EXT = &H80E0
    End Enum

    <Flags()> Enum wgl As UInteger 'Contants used in methods See documentation for help
        WGL_FONT_POLYGONS = 1
    End Enum

    ''' <summary>
    ''' True bit flags, combined with Or in PIXELFORMATDESCRIPTOR.dwFlags. The UI suffix on the top
    ''' bit keeps the literal unsigned.
    ''' </summary>
    <Flags()> Enum PFD_FLAGS As UInteger
        PFD_DOUBLEBUFFER = &H1
        PFD_STEREO = &H2
        PFD_DRAW_TO_WINDOW = &H4
        PFD_DRAW_TO_BITMAP = &H8
        PFD_SUPPORT_GDI = &H10
        PFD_SUPPORT_OPENGL = &H20
        PFD_GENERIC_FORMAT = &H40
        PFD_NEED_PALETTE = &H80
        PFD_NEED_SYSTEM_PALETTE = &H100
        PFD_SWAP_EXCHANGE = &H200
        PFD_SWAP_COPY = &H400
        PFD_SWAP_LAYER_BUFFERS = &H800
        PFD_GENERIC_ACCELERATED = &H1000
        PFD_SUPPORT_DIRECTDRAW = &H2000
        PFD_DIRECT3D_ACCELERATED = &H4000
        PFD_SUPPORT_COMPOSITION = &H8000
        PFD_DEPTH_DONTCARE = &H20000000
        PFD_DOUBLEBUFFER_DONTCARE = &H40000000
        PFD_STEREO_DONTCARE = &H80000000UI
    End Enum

    ''' <summary>
    ''' The native layer type is a signed -1 stored in an unsigned byte, which reads as 255.
    ''' </summary>
    Enum PFD_LAYER_TYPES As Byte
        PFD_MAIN_PLANE = 0
        PFD_OVERLAY_PLANE = 1
        PFD_UNDERLAY_PLANE = 255
    End Enum

    Enum PFD_PIXEL_TYPE As Byte
        PFD_TYPE_RGBA = 0
        PFD_TYPE_COLORINDEX = 1
    End Enum

    ''' <summary>
    ''' Field order and types reproduce the native layout under Visual Basic's default sequential
    ''' layout: 2 + 2 + 4 bytes, then 20 single bytes, then 3 four-byte masks, 40 bytes in all.
    ''' Reordering or retyping a field breaks ChoosePixelFormat and SetPixelFormat.
    ''' </summary>
    Public Structure PIXELFORMATDESCRIPTOR
        Public nSize As UShort
        Public nVersion As UShort
        Public dwFlags As PFD_FLAGS
        Public iPixelType As PFD_PIXEL_TYPE
        Public cColorBits As Byte
        Public cRedBits As Byte
        Public cRedShift As Byte
        Public cGreenBits As Byte
        Public cGreenShift As Byte
        Public cBlueBits As Byte
        Public cBlueShift As Byte
        Public cAlphaBits As Byte
        Public cAlphaShift As Byte
        Public cAccumBits As Byte
        Public cAccumRedBits As Byte
        Public cAccumGreenBits As Byte
        Public cAccumBlueBits As Byte
        Public cAccumAlphaBits As Byte
        Public cDepthBits As Byte
        Public cStencilBits As Byte
        Public cAuxBuffers As Byte
        Public iLayerType As PFD_LAYER_TYPES
        Public bReserved As Byte
        Public dwLayerMask As UInteger
        Public dwVisibleMask As UInteger
        Public dwDamageMask As UInteger

        ''' <summary>
        ''' Must run before ChoosePixelFormat, because a default instance has nSize 0. Fields not
        ''' set here stay 0, so the request asks for no alpha, stencil or accumulation bits.
        ''' </summary>
        Public Sub Init()
            ' nSize is measured with Marshal.SizeOf, so it stays correct if the layout changes.
            nSize = CUShort(Marshal.SizeOf(GetType(PIXELFORMATDESCRIPTOR)))
            nVersion = 1
            dwFlags = PFD_FLAGS.PFD_DOUBLEBUFFER Or PFD_FLAGS.PFD_DRAW_TO_WINDOW Or PFD_FLAGS.PFD_SUPPORT_OPENGL Or PFD_FLAGS.PFD_SUPPORT_COMPOSITION
            iPixelType = PFD_PIXEL_TYPE.PFD_TYPE_RGBA
            ' 24 color bits cover red, green and blue without alpha. The depth request of 32 is a
            ' preference; ChoosePixelFormat may grant fewer bits.
            cColorBits = 24
            cDepthBits = 32
            iLayerType = PFD_LAYER_TYPES.PFD_MAIN_PLANE
            bReserved = 0
        End Sub

        ''' <summary>
        ''' Assigns value to target and returns the same value, so an assignment can be used inside
        ''' an expression.
        ''' </summary>
        Public Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
            target = value
            Return value
        End Function
    End Structure

    Public Structure GL_Vertex
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure
    ''' <summary>
    ''' Input point for Tess. Kenn marks its role: 0 opens a contour with this point, 1 adds a
    ''' point, 2 closes the contour and its X and Y are ignored.
    ''' </summary>
    Public Structure GL_glyhpVertex
        Public X As Double
        Public Y As Double
        Public Kenn As Integer
    End Structure
    ''' <summary>
    ''' Output record of Tess. A record whose X holds the begin marker set by BeginCallbk starts a
    ''' new primitive, and Y then holds its mode; every other record is a vertex.
    ''' </summary>
    Public Structure GL_codeVertex
        Public X As Double
        Public Y As Double
    End Structure

    ''' <summary>
    ''' Several members share the value 0, so ToString on 0 can return any of their names.
    ''' </summary>
    <Flags()> _
     Public Enum gdi As UInteger
        ANSI_CHARSET = 0
        OUT_DEFAULT_PRECIS = 0
        CLIP_DEFAULT_PRECIS = 0
        DEFAULT_QUALITY = 0
        DEFAULT_PITCH = 0
        FW_BOLD = 700
        LF_FACESIZE = 32
    End Enum

    ''' <summary>
    ''' Mirrors the GDI font description: five Integer metrics, eight single-byte fields, then the
    ''' face name.
    ''' </summary>
    Public Structure LogFont
        Public nHeight As Integer
        Public nWidth As Integer
        Public nEscapement As Integer
        Public nOrientation As Integer
        Public fnWeight As Integer
        Public fdwItalic As Byte
        Public fdwUnderline As Byte
        Public fdwStrikeOut As Byte
        Public fdwCharSet As Byte
        Public fdwOutputPrecision As Byte
        Public fdwClipPrecision As Byte
        Public fdwQuality As Byte
        Public fdwPitchAndFamily As Byte
        ''' <summary>
        ''' The array must be assigned with exactly 32 elements before Marshal.StructureToPtr. A
        ''' ByValArray shorter than SizeConst makes marshaling throw.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Public lpszFace() As Char
    End Structure

    'Holds windows *.bmp image data for quick drawing.
    ' struct BITMAPINFOHEADER{
    'DWORD biSize;
    ' LONG biWidth;
    ' LONG biHeight;
    ' WORD  biPlanes;
    ' WORD  biBitCount;
    'DWORD biCompression;
    ' DWORD biSizeImage;
    ' LONG  biXPelsPerMeter;
    ' LONG  biYPelsPerMeter;
    ' DWORD biClrUsed;
    ' DWORD biClrImportant;
    ' }BITMAPINFOHEADER, *PBITMAPINFOHEADER
    <StructLayout(LayoutKind.Sequential)> _
Private Class BITMAPINFOHEADER
        ''' <summary>
        ''' biSize must be set to the header size, 4+4+4+2+2+4*6 = 40 bytes. A positive biHeight
        ''' makes the bitmap bottom-up.
        ''' </summary>
        Public biSize As Integer
        Public biWidth As Integer
        Public biHeight As Integer
        Public biPlanes As Short
        Public biBitCount As Short
        Public biCompression As Integer
        Public biSizeImage As Integer
        Public biXPelsPerMeter As Integer
        Public biYPelsPerMeter As Integer
        Public biClrUsed As Integer
        Public biClrImportant As Integer
    End Class

    ''' <summary>
    ''' Blue comes first, following the GDI palette entry order.
    ''' </summary>
    Private Structure RGBQUAD
        Public rgbBlue As Byte
        Public rgbGreen As Byte
        Public rgbRed As Byte
        Public rgbReserved As Byte
    End Structure

    ''' <summary>
    ''' A header followed by a single palette entry, matching the pbmi parameter of
    ''' CreateDIBSection.
    ''' </summary>
    Private Structure BITMAPINFO
        Dim bmiheader As BITMAPINFOHEADER
        Dim bmiColors As RGBQUAD
    End Structure


    ''' <summary>
    ''' Returns the device context of the window with handle hWnd, as needed by ChoosePixelFormat
    ''' and SwapBuffers.
    ''' </summary>
    Public Declare Function GetDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr

    ''' <summary>
    ''' Next free index in CodeVertexX and CodeVertexY, and after a run the number of records
    ''' written. Tess resets it and the callbacks advance it.
    ''' </summary>
    Public Shared _CodeVertexcount As Integer = 0

    ''' <summary>
    ''' Gets the outline of character c in the given font from GetGlyphOutlineW with format code 2,
    ''' whose buffer is parsed below as polygon and curve headers. GDI is called twice, first for
    ''' the size and then for the data. The routine walks every contour and curve, converting line
    ''' points with DoubleFromFixed and computing quadratic-spline segment ends from the integer
    ''' parts. It throws if the second call returns 0.
    ''' </summary>
    Public Shared Sub GetGlyphShape(ByVal font As Font, ByVal c As Char)
        Dim mat As MAT2 = Nothing
        Dim gm As GLYPHMETRICS = Nothing
        gm = New GLYPHMETRICS()

        mat = New MAT2()

        ' Each FIXED here has fract 0, so eM11 and eM22 are 256.0 and the off-diagonal terms are
        ' 0. The outline is scaled by 256 in both axes with no rotation or shear.
        mat.eM11.fract = 0
        mat.eM11.value = 256
        mat.eM12.fract = 0
        mat.eM12.value = 0
        mat.eM21.fract = 0
        mat.eM21.value = 0
        mat.eM22.fract = 0
        mat.eM22.value = 256

        ' The 1x1 bitmap only supplies a device context for GDI; nothing is drawn into it.
        Using bmp As New Bitmap(1, 1)
            Using g As Graphics = System.Drawing.Graphics.FromImage(bmp)
                ' GetHdc locks the Graphics object until ReleaseHdc, so no Graphics drawing may
                ' happen in between.
                Dim dc As IntPtr = g.GetHdc()
                ' ToHfont creates a new GDI font handle that has to be deleted with DeleteObject
                ' once it is deselected.
                Dim hfont As IntPtr = font.ToHfont
                Dim oldfont As IntPtr = SelectObject(dc, hfont)
                ' With buffer size 0 and a null buffer, the call returns only the number of bytes
                ' the outline needs.
                Dim iSize As Integer = CInt(GetGlyphOutlineW(dc, CUInt(AscW(c)), 2, gm, 0, IntPtr.Zero, mat))
                ' The unmanaged buffer is released in the Finally block once allocated.
                Dim pBuffer As IntPtr = Marshal.AllocHGlobal(iSize)
                Try
                    ' The second call fills pBuffer and returns the byte count. A result of zero
                    ' sends control to the exception below.
                    Dim err As UInteger = GetGlyphOutlineW(dc, CUInt(AscW(c)), 2, gm, CUInt(iSize), pBuffer, mat)
                    If CULng(err) > 0 Then
                        ' Byte sizes used to step through the buffer: 16 for a polygon header (two
                        ' Integers plus a POINTFX), 4 for a curve header, 8 for a point.
                        Dim hbrsize As Integer = Marshal.SizeOf(GetType(TTPOLYGONHEADER))
                        Dim hcsize As Integer = Marshal.SizeOf(GetType(TTPOLYCURVEHEADER))
                        Dim pointsize As Integer = Marshal.SizeOf(GetType(POINTFX))
                        Dim gmOriginX As Double = gm.gmptGlyphOrigin.x
                        Dim gmBBox As Double = gm.gmBlackBoxX
                        Dim gmBBoy As Double = gm.gmBlackBoxY
                        ' Glyph y grows upward, so it is negated here to match a y-down drawing
                        ' space.
                        Dim gmOriginY As Double = -gm.gmptGlyphOrigin.y

                        ' offset is the byte position of the next record. The outer loop reads one
                        ' contour per pass until the returned size is used up.
                        Dim offset As Integer = 0
                        While offset < iSize
                            ' ToInt64 keeps the address arithmetic correct for both 32-bit and
                            ' 64-bit pointers.
                            Dim lpOffset As New IntPtr(pBuffer.ToInt64 + offset)
                            Dim hrgn As TTPOLYGONHEADER = DirectCast(Marshal.PtrToStructure(lpOffset, GetType(TTPOLYGONHEADER)), TTPOLYGONHEADER)
                            Dim startX As Double = DoubleFromFixed(hrgn.pfxStart.x)
                            Dim startY As Double = DoubleFromFixed(hrgn.pfxStart.y)
                            ' cb counts the polygon header and all of its curve records. A contour
                            ' with cb = 36 is a 16-byte header, a 4-byte curve header and two
                            ' 8-byte points.
                            Dim endPolygon As Integer = offset + hrgn.cb
                            offset += hbrsize
                            ' The inner loop reads curve records until the contour's byte count is
                            ' used up. The next outer pass then starts at the following polygon
                            ' header.
                            While offset < endPolygon
                                Dim lpCurveOffset As New IntPtr(pBuffer.ToInt64 + offset)
                                Dim hcurve As TTPOLYCURVEHEADER = DirectCast(Marshal.PtrToStructure(lpCurveOffset, GetType(TTPOLYCURVEHEADER)), TTPOLYCURVEHEADER)
                                offset += hcsize
                                ' The array is dimensioned with upper bound cpfx - 1, giving
                                ' exactly cpfx elements for the points that follow the curve
                                ' header.
                                Dim bpfx(hcurve.cpfx - 1) As POINTFX
                                For i As Integer = 0 To CInt(hcurve.cpfx) - 1
                                    Dim lpCurvePointOffset As New IntPtr(pBuffer.ToInt64 + offset)
                                    bpfx(i) = DirectCast(Marshal.PtrToStructure(lpCurvePointOffset, GetType(POINTFX)), POINTFX)
                                    offset += pointsize
                                Next
                                ' For line records, each point is a polyline vertex, converted to
                                ' Double with the full fixed-point fraction.
                                If hcurve.wType = 1 Then 'TT_PRIM_LINE ''' flattening polygones
                                    For i As Integer = 0 To CInt(hcurve.cpfx) - 1
                                        Dim x As Double = DoubleFromFixed(bpfx(i).x)
                                        Dim y As Double = DoubleFromFixed(bpfx(i).y)
                                        x = x
                                    Next
                                Else 'TT_PRIM_QSPLINE
                                    ' For spline records, each adjacent pair of control points
                                    ' yields one segment. Only the integer part of each coordinate
                                    ' is used, and y is negated as above.
                                    For u As Integer = 0 To CInt(hcurve.cpfx) - 2
                                        Dim A = bpfx(u)
                                        Dim B = bpfx(u + 1)
                                        Dim x As Short = A.x.value
                                        Dim y As Short = -A.y.value
                                        ' Between two control points, the segment end is their
                                        ' midpoint. For the last pair, it is the final point
                                        ' itself. For example, A.x = 10 and B.x = 20 give an end
                                        ' at 15.
                                        If u < CInt(hcurve.cpfx) - 2 Then
                                            Dim by As Short = CShort((A.x.value + B.x.value) / 2)
                                            Dim by1 As Short = CShort(-((A.y.value + B.y.value) / 2))
                                        Else
                                            Dim by As Short = B.x.value
                                            Dim by1 As Short = -B.y.value
                                            by = by
                                        End If
                                    Next
                                End If
                            End While
                        End While
                    Else
                        ' err is formatted in hexadecimal for the message.
                        Throw New Exception("Could not retrieve glyph (GDI Error: 0x" + err.ToString("X") + ")")
                    End If
                    ' The old font is restored before the new one is deleted, because a font still
                    ' selected into a DC cannot be deleted.
                    SelectObject(dc, oldfont)
                    DeleteObject(hfont)
                    g.ReleaseHdc(dc)
                Finally
                    ' Runs after both the parse and the throw.
                    Marshal.FreeHGlobal(pBuffer)
                End Try
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' FIXED is a 16.16 number: value is the signed integer part and fract the unsigned fraction in
    ''' 1/65536 steps. fract is stored as a signed Short, so a negative fract means its top bit is
    ''' set. The unsigned value is rebuilt as 32768 plus the low 15 bits. For example, value 2 with
    ''' fract -16384 (&amp;HC000) gives 2 + 49152/65536 = 2.75, and value -1 with fract -32768 gives
    ''' -0.5.
    ''' </summary>
    Public Shared Function DoubleFromFixed(ByVal f As FIXED) As Double
        Dim d As Double = f.value
        If f.fract < 0 Then
            d += (32768 + (f.fract And 32767)) / 65536.0
        Else
            d += (f.fract / 65536.0)
        End If
        Return d
    End Function
    ''' <summary>
    ''' fract comes first because the fraction occupies the low 16 bits of the native little-endian
    ''' 32-bit value.
    ''' </summary>
    Public Structure FIXED
        Public fract As Short
        Public value As Short
    End Structure
    ''' <summary>
    ''' A point whose two coordinates are 16.16 fixed-point numbers, 8 bytes in all.
    ''' </summary>
    Public Structure POINTFX
        <MarshalAs(UnmanagedType.Struct)> Public x As FIXED
        <MarshalAs(UnmanagedType.Struct)> Public y As FIXED
    End Structure
    ''' <summary>
    ''' 4 + 4 + 8 + 2 + 2 = 20 bytes in native order. The black box is the glyph's inked extent, and
    ''' the origin is its upper-left corner relative to the character origin.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure GLYPHMETRICS
        Public gmBlackBoxX As Integer
        Public gmBlackBoxY As Integer
        <MarshalAs(UnmanagedType.Struct)> Public gmptGlyphOrigin As POINT
        Public gmCellIncX As Short
        Public gmCellIncY As Short
    End Structure
    <StructLayout(LayoutKind.Sequential)> Public Structure POINT
        Public x As Integer
        Public y As Integer
    End Structure
    ''' <summary>
    ''' A 2x2 transform applied to the glyph before the outline is returned: eM11 and eM22 scale x
    ''' and y, eM12 and eM21 shear them.
    ''' </summary>
    Public Structure MAT2
        <MarshalAs(UnmanagedType.Struct)> Public eM11 As FIXED
        <MarshalAs(UnmanagedType.Struct)> Public eM12 As FIXED
        <MarshalAs(UnmanagedType.Struct)> Public eM21 As FIXED
        <MarshalAs(UnmanagedType.Struct)> Public eM22 As FIXED
    End Structure
    ''' <summary>
    ''' cb is the byte length of the whole contour, header included. pfxStart is the contour's first
    ''' point.
    ''' </summary>
    Public Structure TTPOLYGONHEADER
        Public cb As Integer
        Public dwType As Integer
        <MarshalAs(UnmanagedType.Struct)> Public pfxStart As POINTFX
    End Structure
    ''' <summary>
    ''' wType selects the curve kind and cpfx is the number of POINTFX records that follow directly.
    ''' </summary>
    Public Structure TTPOLYCURVEHEADER
        Public wType As Short
        Public cpfx As Short
    End Structure
    ''' <summary>
    ''' Samples the quadratic Bezier through PointA, PointB and PointC for parameter values from 0
    ''' to 1 in steps of sngResolution.
    ''' </summary>
    Private Shared Sub Spline(ByVal PointA As AS_Point2d, ByVal PointB As AS_Point2d, ByVal PointC As AS_Point2d, ByVal sngResolution As Integer)
        Dim dx As Single, dy As Single
        Dim MyArray As Single = 0
        Dim i As Single
        For i = MyArray To 1 Step sngResolution
            ' Expanding (1-t)^2*A + 2t(1-t)*B + t^2*C gives (A - 2B + C)t^2 + (2B - 2A)t + A, the
            ' form used here. At t = 0.5 with A.X = 0, B.X = 10 and C.X = 20, the result is 0*0.25
            ' + 0*0.5 + 0 = 10... more precisely (0 - 20 + 20)*0.25 + (20 - 0)*0.5 + 0 = 10.
            dx = CSng(((PointA.X - (2 * PointB.X) + PointC.X) * (i ^ 2)) + ((2 * PointB.X - (2 * PointA.X)) * i) + PointA.X)
            dy = CSng(((PointA.Y - (2 * PointB.Y) + PointC.Y) * (i ^ 2)) + ((2 * PointB.Y - (2 * PointA.Y)) * i) + PointA.Y)
        Next i
    End Sub

    ''' <summary>
    ''' Tessellates the flagged contours in pVertex and returns triangle records in pCodeVertex,
    ''' with their count in pCodeVertexCount. pCodeVertex is first re-created with pCodeVertexCount
    ''' + 1 empty elements, so its earlier contents are lost whatever the outcome. Returns False,
    ''' leaving pCodeVertexCount unchanged, when fewer than 3 records were produced.
    ''' </summary>
    Public Shared Function Tess(ByRef pVertex As GL_glyhpVertex(), ByVal pVertexCount As Integer, ByRef pCodeVertex As GL_codeVertex(), ByRef pCodeVertexCount As Integer) As Boolean
        ' == Tessalation ==
        ' for curved Objekte
        Dim tessObj As Tao.OpenGl.Glu.GLUtesselator = Tao.OpenGl.Glu.gluNewTess()
        ' Flat shading holds while the tessellator runs. The Finally block sets GL_SMOOTH again,
        ' whatever the previous mode was.
        glShadeModel(ShadingModel.GL_FLAT)

        ' Starts the shared record index at 0, so the callbacks write from the beginning of
        ' CodeVertexX and CodeVertexY.
        _CodeVertexcount = 0

        ' The callbacks are registered before any contour is submitted, because GLU invokes them
        ' during gluTessEndPolygon.
        Tao.OpenGl.Glu.gluTessCallback(tessObj, Tao.OpenGl.Glu.GLU_TESS_VERTEX, New Tao.OpenGl.Glu.TessVertexCallback(AddressOf VertexCallbk))
        Tao.OpenGl.Glu.gluTessCallback(tessObj, Tao.OpenGl.Glu.GLU_TESS_BEGIN, New Tao.OpenGl.Glu.TessBeginCallback(AddressOf BeginCallbk))
        Tao.OpenGl.Glu.gluTessCallback(tessObj, Tao.OpenGl.Glu.GLU_TESS_END, New Tao.OpenGl.Glu.TessEndCallback(AddressOf EndCallbk))
        Tao.OpenGl.Glu.gluTessCallback(tessObj, Tao.OpenGl.Glu.GLU_TESS_ERROR, New Tao.OpenGl.Glu.TessErrorCallback(AddressOf ErrorCallbk))

        ' CODEVERTEX > pCodeVertex.Length
        ReDim pCodeVertex(pCodeVertexCount)
        Dim i As Integer
        Dim ii As Integer

        ' nVt holds one coordinate array per submitted vertex. nPin holds the GCHandle that fixes
        ' each array in memory while GLU keeps its address.
        Dim nVt As Double()()
        Dim nPin As GCHandle() = Nothing
        Try
            ii = 0 ' == Dimmen
            ' pVertexCount + 2 slots are enough, because ii advances at most once per input entry.
            ReDim nVt(pVertexCount + 1)
            ReDim nPin(pVertexCount + 1)
            'Tess
            Tao.OpenGl.Glu.gluTessBeginPolygon(tessObj, System.IntPtr.Zero)
            ' Kenn drives the contour structure. The sequence 0, 1, 1, 1, 2 submits one closed
            ' contour of four points, and any Kenn value other than 0, 1 or 2 is skipped.
            For i = 0 To pVertexCount - 1
                If pVertex(i).Kenn = 0 Then
                    Tao.OpenGl.Glu.gluTessBeginContour(tessObj)

                    'Daten
                    nVt(ii) = New Double() {pVertex(i).X, pVertex(i).Y, 0}
                    ' Pinning keeps the array at a fixed address, because GLU stores the pointer
                    ' and reads it again when the tessellation runs at gluTessEndPolygon.
                    nPin(ii) = GCHandle.Alloc(nVt(ii), GCHandleType.Pinned)
                    ' The same array is passed as coordinates and as vertex data, so VertexCallbk
                    ' later reads the point's x, y and z back from it.
                    Tao.OpenGl.Glu.gluTessVertex(tessObj, nVt(ii), nVt(ii))
                    ii = ii + 1
                ElseIf pVertex(i).Kenn = 1 Then


                    'Daten
                    nVt(ii) = New Double() {pVertex(i).X, pVertex(i).Y, 0}
                    nPin(ii) = GCHandle.Alloc(nVt(ii), GCHandleType.Pinned)
                    Tao.OpenGl.Glu.gluTessVertex(tessObj, nVt(ii), nVt(ii))
                    ii = ii + 1

                ElseIf pVertex(i).Kenn = 2 Then
                    ' Entries with Kenn 2 only close the open contour; their coordinates are not
                    ' submitted.
                    Tao.OpenGl.Glu.gluTessEndContour(tessObj)
                End If
            Next i
            ' The tessellation runs here, and BeginCallbk and VertexCallbk append their records to
            ' the shared arrays during this call.
            Tao.OpenGl.Glu.gluTessEndPolygon(tessObj)
        Finally
            ' The tessellator is deleted before the handles are freed, so GLU no longer holds any
            ' of the pinned addresses. Slots never filled hold a default GCHandle, which is why
            ' IsAllocated is checked.
            Tao.OpenGl.Glu.gluDeleteTess(tessObj)
            If nPin IsNot Nothing Then
                For Each h As GCHandle In nPin
                    If h.IsAllocated Then h.Free()
                Next
            End If
            glShadeModel(ShadingModel.GL_SMOOTH)
        End Try

        ' Both begin markers and vertices are counted. One triangle yields 4 records (a marker
        ' plus 3 vertices), so a result below 3 cannot hold a complete primitive.
        If _CodeVertexcount < 3 Then Return False

        pCodeVertexCount = _CodeVertexcount
        ' The output array grows only when fewer than 3 spare slots would remain, and then to the
        ' count plus 20. With an input count of 10 (length 11) and 12 records, 11 < 15, so the
        ' array is resized to 32 elements.
        If pCodeVertex.Length < pCodeVertexCount + 3 Then Array.Resize(pCodeVertex, pCodeVertexCount + 20)
        Dim z As Integer
        ' Copies the records in order, so markers and vertices keep their grouping for the caller.
        For z = 0 To _CodeVertexcount - 1
            pCodeVertex(z).X = CodeVertexX(z)
            pCodeVertex(z).Y = CodeVertexY(z)
        Next z
        Return True
    End Function

    ''' <summary>
    ''' Writes a group-start record for each primitive GLU emits. X holds the fixed marker and Y the
    ''' mode GLU reports, which can be GL_TRIANGLES, GL_TRIANGLE_FAN or GL_TRIANGLE_STRIP. Vertex
    ''' records follow until the next marker.
    ''' </summary>
    Private Shared Sub BeginCallbk(ByVal which As Integer)
        CodeVertexX(_CodeVertexcount) = -10017 ' GL_TRIANGLES wert
        CodeVertexY(_CodeVertexcount) = which
        _CodeVertexcount += 1
    End Sub
    ''' <summary>
    ''' Empty body; Tess registers only the vertex, begin, end and error callbacks.
    ''' </summary>
    Private Shared Sub Combine(ByVal coordinates As Double(), ByVal vertexData As Double(), ByVal weight As Single(), ByVal dataOut As Double())

    End Sub
    ''' <summary>
    ''' Writes no record, so primitive boundaries appear in the output only as the next begin
    ''' marker.
    ''' </summary>
    Private Shared Sub EndCallbk()

    End Sub
    ''' <summary>
    ''' Errors reported by GLU produce no record. Tess returns whatever records were gathered up to
    ''' that point.
    ''' </summary>
    Private Shared Sub ErrorCallbk()

    End Sub
    ''' <summary>
    ''' vertexData is the pinned coordinate array Tess passed as vertex data to gluTessVertex. Its x
    ''' and y become one output record and z is dropped.
    ''' </summary>
    Private Shared Sub VertexCallbk(ByVal vertexData As System.IntPtr)
        Dim pointer(2) As Double
        ' Copies three doubles (x, y, z) from the unmanaged address into a managed array before
        ' reading them.
        System.Runtime.InteropServices.Marshal.Copy(vertexData, pointer, 0, 3)
        CodeVertexX(_CodeVertexcount) = pointer(0)
        CodeVertexY(_CodeVertexcount) = pointer(1)
        _CodeVertexcount += 1
    End Sub

End Class
