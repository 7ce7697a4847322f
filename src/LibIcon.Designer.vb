'------------------------------------------------------------------------------
' LibIcon.resx の厳密に型指定されたリソース モジュールです。
' リソース ファイル (LibIcon.resx) に合わせて Visual Basic が生成する形のものです。
'------------------------------------------------------------------------------

Namespace My.Resources

    Friend Module LibIcon

        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' このモジュールで使用されている ResourceManager インスタンスを返します。
        ''' </summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("clsLibrary.LibIcon", GetType(LibIcon).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' 型 System.Drawing.Bitmap のローカライズされたリソースを検索します。
        ''' </summary>
        Friend ReadOnly Property icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icon"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
