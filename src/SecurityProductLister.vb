' Reports the display names of antivirus, firewall and antispyware products registered with
' Windows Security Center by querying WMI in both the older and newer namespaces, then joins them
' into a single string.
Imports System.Management

Public Module SecurityProductLister
    Public Function ListSecurityProducts() As String
        ' Union drops duplicates, so a product listed in both namespaces appears once; a failed
        ' query contributes an "[error: ...]" entry instead.
        Return String.Join("; ", _
            GetProducts("root\SecurityCenter", "AntiVirusProduct").Union( _
            GetProducts("root\SecurityCenter", "FirewallProduct").Union( _
            GetProducts("root\SecurityCenter", "AntiSpywareProduct").Union( _
            GetProducts("root\SecurityCenter2", "AntiVirusProduct").Union( _
            GetProducts("root\SecurityCenter2", "FirewallProduct").Union( _
            GetProducts("root\SecurityCenter2", "AntiSpywareProduct")))))).ToArray)
    End Function

    Private Function GetProducts(Namespace_ As String, Querytype As String) As List(Of String)
        Dim list As New List(Of String)
        Try
            Using searcher As New ManagementObjectSearcher( _
                        "\\.\" + Namespace_, _
                        "SELECT * FROM " + Querytype)
                Using products = searcher.[Get]()
                    For Each product As ManagementBaseObject In products
                        list.Add(CStr(product.GetPropertyValue("displayName")))
                        product.Dispose()
                    Next
                End Using
            End Using
            Return list
        Catch e As Exception
            list.Add(("[error: " + e.Message + "]"))
            Return list
        End Try
    End Function
End Module
