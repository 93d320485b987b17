Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Partial Friend Module Resources
        
        Friend ReadOnly Property wrench() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wrench", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property wrench_plus_7230() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wrench_plus_7230", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property xfmail() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("xfmail", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property YaKassa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("YaKassa", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property yamap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("yamap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property yandex() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("yandex", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Yellow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Yellow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property youmoney() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("youmoney", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property zajzev() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zajzev", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property zCHANCE() As String
            Get
                Return ResourceManager.GetString("zCHANCE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ZedGraph() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ZedGraph", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property zoom_6555() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zoom_6555", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
