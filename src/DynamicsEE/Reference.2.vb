Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace DynamicsEE
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0")>  _
    Public Delegate Sub GetInfoFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetInfoFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0")>  _
    Public Delegate Sub GetPrognosisFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetPrognosisFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2053.0")>  _
    Public Delegate Sub GetTermstructureFileCompletedEventHandler(ByVal sender As Object, ByVal e As GetTermstructureFileCompletedEventArgs)
End Namespace
