Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Bsp_VSTO_VB2008.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die &lt;?xml version="1.0" encoding="utf-16" ?&gt;
        '''&lt;hr&gt;&lt;br/&gt;&lt;b&gt;Kundendaten&lt;/b&gt;&lt;br/&gt;&lt;ul&gt;
        '''&lt;li&gt;
        '''  &lt;b&gt;Name:&lt;/b&gt; %KundenName 
        '''&lt;/li&gt;
        '''&lt;li&gt;
        '''  &lt;b&gt;Adresse:&lt;/b&gt; %KundenAdresse 
        '''&lt;/li&gt;
        '''&lt;li&gt;
        '''  &lt;b&gt;Im Auftrag von:&lt;/b&gt; %Vertreter 
        '''&lt;/li&gt;
        '''&lt;/ul&gt;
        '''&lt;hr&gt;&lt;br/&gt;.
        '''</summary>
        Friend ReadOnly Property KundenDaten() As String
            Get
                Return ResourceManager.GetString("KundenDaten", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
