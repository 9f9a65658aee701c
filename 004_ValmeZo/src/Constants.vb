''' <summary>
''' Holds shared markup names and the builder of the HTML head element for generated pages. HtmlHead
''' returns an XElement tree that always has the Content-Type meta. When Bootstrap is wanted, it
''' also has the compatibility and viewport metas, the stylesheets, and then scripts from public
''' CDNs in load order.
''' </summary>
Public Module Constants
    ''' <summary>
    ''' Fixed class and attribute names for generated markup, held as constants so that all uses
    ''' share one spelling.
    ''' </summary>
    Public Const SkipDivClass As String = "skipDiv"
    Public Const ButtonActionAtt As String = "buttonAction"
    Public Const DataAtt As String = "data"
    Public Const ParamListAtt As String = "paramlist"


    ''' <summary>
    ''' Builds a new head element on each call, so one caller's additions never reach another page.
    ''' With useBootstrap False the result is only the head with the UTF-8 Content-Type meta, so the
    ''' encoding stays declared even without the styling libraries.
    ''' </summary>
    Function HtmlHead(Optional useBootstrap As Boolean = True) As XElement
        Dim aa_chartsCss = New XElement("link",
                             New XAttribute("rel", "stylesheet"),
                             New XAttribute("href", "https://resources.example/cdn/bs-theme.css"),
                             New XAttribute("crossorigin", "anonymous"))

        Dim _metaContentType = New XElement(XName.Get("meta"),
                                   New XAttribute(XName.Get("http-equiv"), "Content-Type"),
                                   New XAttribute(XName.Get("content"), "text/html; charset=UTF-8"))
        Dim _metaHttpEquiv = New XElement(XName.Get("meta"),
                                   New XAttribute(XName.Get("http-equiv"), "X-UA-Compatible"),
                                   New XAttribute(XName.Get("content"), "IE=edge"))
        Dim _metaViewport = New XElement(XName.Get("meta"),
                                   New XAttribute(XName.Get("name"), "viewport"),
                                   New XAttribute(XName.Get("content"), "width=device-width, initial-scale=1"))

        ' The integrity value makes the browser refuse the file if its hash does not match. The
        ' crossorigin anonymous value lets the browser fetch the file from another origin without
        ' credentials, so that check can run.
        Dim cssFile = New XElement(XName.Get("link"),
                                   New XAttribute(XName.Get("rel"), "stylesheet"),
                                   New XAttribute(XName.Get("href"), "https://maxcdn.bootstrapcdn.com/bootstrap/3.3.5/css/bootstrap.min.css"),
                                   New XAttribute(XName.Get("integrity"), "sha512-dTfge/zgoMYpP7QbHy4gWMEGsbsdZeCXz7irItjcC3sPUFtf0kuFbDz/ixG7ArTxmDjLXDmezHubeNikyKGVyQ=="),
                                   New XAttribute(XName.Get("crossorigin"), "anonymous"))

        Dim themeCssFile = New XElement(XName.Get("link"),
                         New XAttribute(XName.Get("rel"), "stylesheet"),
                         New XAttribute(XName.Get("href"), "https://maxcdn.bootstrapcdn.com/bootstrap/3.3.5/css/bootstrap-theme.min.css"),
                         New XAttribute(XName.Get("integrity"), "sha384-aUGj/X2zp5rLCbBxumKTCw2Z50WgIr1vs/PFN4praOTvYXWlVyh2UtNUU0KAUhAX"),
                         New XAttribute(XName.Get("crossorigin"), "anonymous"))

        ' The empty string content makes LINQ to XML write separate opening and closing tags. In
        ' HTML a self-closing script tag is not treated as closed, and the markup after it would
        ' be taken as script.
        Dim jQuery = New XElement(XName.Get("script"),
                                  New XAttribute(XName.Get("src"), "https://ajax.googleapis.com/ajax/libs/jquery/1.11.3/jquery.min.js"),
                                  "")

        Dim bfJs = New XElement(XName.Get("script"),
                                  New XAttribute(XName.Get("src"), "https://maxcdn.bootstrapcdn.com/bootstrap/3.3.6/js/bootstrap.min.js"),
                                  "")

        Dim d3 = New XElement(XName.Get("script"),
                                        New XAttribute(XName.Get("src"), "https://cdnjs.cloudflare.com/ajax/libs/d3/3.2.2/d3.v3.min.js"),
                                  "")


        Dim uvcharts = New XElement(XName.Get("script"),
                                        New XAttribute(XName.Get("src"), "https://resources.example/cdn/uvcharts.min.js"),
                                  "")

        Dim dataTablesJs = New XElement(XName.Get("script"),
                                        New XAttribute(XName.Get("src"), "https://cdn.datatables.net/1.10.10/js/jquery.dataTables.min.js"),
                                  "")
        Dim dataTablesBfJs = New XElement(XName.Get("script"),
                                        New XAttribute(XName.Get("src"), "https://cdn.datatables.net/1.10.10/js/dataTables.bootstrap.min.js"),
                                    "")

        Dim dataTablesBfCss = New XElement(XName.Get("link"),
                          New XAttribute(XName.Get("rel"), "stylesheet"),
                          New XAttribute(XName.Get("href"), "https://cdn.datatables.net/1.10.10/css/dataTables.bootstrap.min.css"))

        Dim dropDownJs = New XElement(XName.Get("script"),
                                       New XAttribute(XName.Get("src"), "https://cdn.rawgit.com/behigh/bootstrap_dropdowns_enhancement/master/dist/js/dropdowns-enhancement.js"),
                                       "")

        Dim dropDownCss = New XElement(XName.Get("link"),
                          New XAttribute(XName.Get("rel"), "stylesheet"),
                          New XAttribute(XName.Get("href"), "https://cdn.rawgit.com/behigh/bootstrap_dropdowns_enhancement/master/dist/css/dropdowns-enhancement.css"))


        ' The Content-Type meta is the first child, so the charset is declared before any other
        ' element in the head.
        Dim result = New XElement("head", _metaContentType)
        If useBootstrap Then
            result.Add(_metaHttpEquiv)
            result.Add(_metaViewport)
            ' Stylesheets are added in cascade order: Bootstrap, then its theme, then the custom
            ' and plugin styles. Later sheets win over earlier ones on equal selectors.
            result.Add(cssFile)
            result.Add(themeCssFile)
            result.Add(aa_chartsCss)
            result.Add(dropDownCss)
            result.Add(dataTablesBfCss)

            ' Scripts run in the order they are added. jQuery must come before Bootstrap's script
            ' and the dropdown plugin that extend it, d3 comes ahead of the uvcharts file, and
            ' DataTables comes before its Bootstrap adapter.
            result.Add(jQuery)
            result.Add(bfJs)
            result.Add(dropDownJs)

            result.Add(d3)
            result.Add(uvcharts)

            result.Add(dataTablesJs)
            result.Add(dataTablesBfJs)
        End If
        Return result
    End Function

End Module
