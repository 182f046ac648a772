Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Serialization

Namespace BridgeTrader.BridgeTraderLink

    ''' <summary>
    ''' Translates between CLR types and short lowercase type names for Newtonsoft.Json's type-name
    ''' handling. BindToName emits a lowercased name, trimming characters and fixed substrings
    ''' unless the type name starts with a fixed prefix. BindToType lowercases its input, chooses a
    ''' namespace-style prefix by matching fixed strings, capitalizes the first letter, then
    ''' resolves the result through Type.GetType. ReplaceTypeNames applies two regex substitutions
    ''' to raw text, with the direction flag choosing which pair.
    ''' </summary>
    Class TypeNameBinder
        Implements ISerializationBinder

        Private Sub BindToName(serializedType As Type, ByRef assemblyName As String, ByRef typeName As String) Implements ISerializationBinder.BindToName
            assemblyName = Nothing
            typeName = serializedType.Name
            If Not typeName.StartsWith(v(Of String)(385925722UI)) Then
                ' Drops the first character; Type.Name is never empty, so this cannot fail.
                typeName = typeName.Substring(1)
                typeName = typeName.Replace(v(Of String)(2588255857UI), "")
                If typeName <> x(Of String)(499393780UI) Then
                    typeName = typeName.Replace(v(Of String)(3028721884UI), "")
                End If
                typeName = typeName.Replace(w(Of String)(1392956268UI), "")
            End If
            ' Lowercasing lets BindToType match case-insensitively, since it lowercases its input
            ' too.
            typeName = typeName.ToLower
        End Sub

        Private Function BindToType(assemblyName As String, typeName As String) As Type Implements ISerializationBinder.BindToType
            Dim res As Type
            Dim s As String = ""
            typeName = typeName.ToLower
            If typeName.StartsWith(t(Of String)(3555345895UI)) Then
                s = t(Of String)(1658213350UI)
                typeName = typeName.Replace(v(Of String)(2697948831UI), "")
                If typeName.StartsWith(x(Of String)(2557047839UI)) Then
                    ' Rebuilds the name as a fixed string plus the sixth character uppercased plus
                    ' the rest lowercased, so at least six characters must remain.
                    typeName = w(Of String)(3519640304UI) + typeName.Substring(5, 1).ToUpper + typeName.Substring(6).ToLower
                ElseIf typeName.Equals(w(Of String)(3452511845UI)) Then
                    typeName = ""
                End If
            ElseIf typeName.Equals(x(Of String)(1477812994UI)) Then
                s = t(Of String)(1876817350UI)
                typeName = ""
            ElseIf Not typeName.StartsWith(t(Of String)(2645557071UI)) Then
                Select Case typeName
                    Case t(Of String)(2786606174UI), t(Of String)(4197097204UI), w(Of String)(3886168497UI)
                        s = w(Of String)(690785780UI)
                    Case Else
                        s = u(Of String)(1569291116UI)
                End Select
                ' Matching runs before the rename, so the renamed value never reaches the Select.
                If typeName = w(Of String)(3886168497UI) Then typeName = u(Of String)(3800967443UI)
            End If
            ' For example, a remaining name of "order" becomes s followed by "Order"; an emptied
            ' name resolves to s alone.
            If typeName.Length > 0 Then
                typeName = s + typeName.ToUpper.Substring(0, 1) + typeName.Substring(1)
            Else
                typeName = s
            End If
            res = Nothing
            If typeName.Equals(w(Of String)(1155328330UI)) Then
                ' Passing False makes an unresolved name return Nothing instead of throwing.
                res = Type.GetType(w(Of String)(2322041368UI) + typeName + u(Of String)(3489340464UI), False)
            Else
                res = Type.GetType(t(Of String)(261783011UI) + typeName + x(Of String)(543337948UI), False)
            End If
            ' Falls back to the bare name when the wrapped lookup finds nothing; the caller may
            ' still receive Nothing.
            If res Is Nothing Then res = Type.GetType(typeName)
            Return res
        End Function

        Friend Shared Function ReplaceTypeNames(s As String, reverse As Boolean) As String
            Dim result As String = s
            ' Each substitution runs on the output of the one before, so their order matters.
            If reverse Then
                result = Regex.Replace(result, x(Of String)(2403243251UI), x(Of String)(556265243UI))
                result = Regex.Replace(result, t(Of String)(1192883968UI), x(Of String)(3793969778UI))
            Else
                result = Regex.Replace(result, x(Of String)(722997126UI), x(Of String)(1613528004UI))
                result = Regex.Replace(result, w(Of String)(2285798807UI), w(Of String)(1754127798UI))
            End If
            Return result
        End Function
    End Class

End Namespace
