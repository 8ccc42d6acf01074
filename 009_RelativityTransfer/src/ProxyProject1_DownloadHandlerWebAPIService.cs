namespace Relativity.Transfer {

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void FileFillCompletedEventHandler(object sender, FileFillCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void BeginFillCompletedEventHandler(object sender, BeginFillCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void GenerateDistributedAuthenticationTokenCompletedEventHandler(object sender, GenerateDistributedAuthenticationTokenCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void GenerateAuthenticationTokenCompletedEventHandler(object sender, GenerateAuthenticationTokenCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void GetLatestAuthenticationTokenCompletedEventHandler(object sender, GetLatestAuthenticationTokenCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void ClearCookiesBeforeLoginCompletedEventHandler(object sender, System.ComponentModel.AsyncCompletedEventArgs e);
}
