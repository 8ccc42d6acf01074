namespace Relativity.Transfer {

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void GetServerTimezoneOffsetCompletedEventHandler(object sender, GetServerTimezoneOffsetCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void GetRelativityUrlCompletedEventHandler(object sender, GetRelativityUrlCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void GetBcpShareSpaceReportCompletedEventHandler(object sender, GetBcpShareSpaceReportCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void GetDefaultRepositorySpaceReportCompletedEventHandler(object sender, GetDefaultRepositorySpaceReportCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void GetInstanceInformationCompletedEventHandler(object sender, GetInstanceInformationCompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.6.1055.0")]
    public delegate void GetBcpSharePathCompletedEventHandler(object sender, GetBcpSharePathCompletedEventArgs e);
}
