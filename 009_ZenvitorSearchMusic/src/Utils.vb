Imports Zenvitor.CommUtilities
Imports Newtonsoft.Json.Linq
Imports System.Xml

''' <summary>
''' Inherits the shared helpers, so members of CommUtilities.Utils can also be called through
''' this class.
''' </summary>
Friend Class Utils
    Inherits CommUtilities.Utils

    ''' <summary>
    ''' Retrieve the track image URL from a valid XML node
    ''' </summary>
    ''' <param name="node">The node to parse from</param>
    ''' <returns>The image URL, or string.empty if not available</returns>
    ''' <remarks></remarks>
    Public Shared Function GetTrackImageURL(node As XmlNode) As String
        Try
            If node IsNot Nothing Then
                ' Only direct "image" children are selected. Image elements nested deeper are
                ' ignored.
                Dim imageNodes As XmlNodeList = node.SelectNodes("image")

                ' The first element sized "medium" wins. If none exists, the first image's
                ' text is returned, whatever its size.
                If imageNodes IsNot Nothing And imageNodes.Count > 0 Then
                    ' get medium sized image
                    For Each imgNode As XmlNode In imageNodes
                        ' An image element without a size attribute throws here, which makes
                        ' the result an empty string.
                        If imgNode.Attributes("size").Value = "medium" Then
                            Return imgNode.InnerText
                        End If
                    Next

                    ' if we didn't get medium image, use the 1st one
                    Return imageNodes(0).InnerText
                End If
            End If
        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Retrieve the track image URL from a valid JSON node
    ''' </summary>
    ''' <param name="node">The node to parse from</param>
    ''' <returns>The image URL, or string.empty if not available</returns>
    ''' <remarks></remarks>
    Public Shared Function GetTrackImageURL(node As JObject) As String
        Try

            ' Expects an array of objects, each holding "size" and "#text", which mirrors the
            ' XML form.
            Dim imageJson As JArray = node("image")

            If imageJson IsNot Nothing And imageJson.Count > 0 Then
                ' get medium sized image
                For Each imgNode As JObject In imageJson
                    If imgNode("size").ToString() = "medium" Then
                        Return imgNode("#text").ToString()
                    End If
                Next

                ' if we didn't get medium image, use the 1st one
                Return imageJson(0)("#text").ToString()
            End If

        Catch ex As Exception
            Logger.Log.e(ex)
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Determine if the JSON search result is valid
    ''' </summary>
    ''' <param name="json">The element to test</param>
    ''' <returns>Boolean value indicating if there are results returned</returns>
    ''' <remarks></remarks>
    Public Shared Function IsValidJsonResult(json As JObject) As Boolean
        Try
            ' Only a "state" whose text is exactly "1" counts. A missing state or any
            ' exception gives False.
            If json IsNot Nothing AndAlso json("state") IsNot Nothing AndAlso json("state").ToString() = "1" Then
                Return True
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function
End Class
