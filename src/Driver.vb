''' <summary>
''' Builds a Device by picking one "width=height=user agent" string from a list and splitting it
''' into its three fields.
''' </summary>
Module Driver

    Class Device
        Public Height As Integer
        Public Width As Integer
        Public User_Agent As String
    End Class

    Function RandDevice() As Device
        Dim DEVICE_DATA As String = RandStr({"360=640=Mozilla/5.0 (Linux; U; Android 4.3; en-us; SM-N900T Build/JSS15J) AppleWebKit/534.30 (KHTML, like Gecko) Version/4.0 Mobile Safari/534.30"
                                             })
        Dim result = New Device
        ' For "360=640=Mozilla/..." this gives Width 360 and Height 640, and the last piece
        ' becomes the user agent.
        Dim splited = DEVICE_DATA.Split("=")
        result.Width = Integer.Parse(splited.First)
        result.Height = Integer.Parse(splited(1))
        result.User_Agent = splited.Last
        Return result
    End Function

    Private Randm As New Random
    Function RandStr(Strs As String()) As String
        Return Strs(Randm.Next(Strs.Length))
    End Function
End Module
