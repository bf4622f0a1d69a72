/*
 * Builds a catalog of named client-resource packages, grouped into nested classes, that can be
 * registered on a Web Forms control. Each Package holds an ordered Components list. Its entries
 * are either single script or stylesheet files, made by JavaScriptResolver and CssResolver from a
 * root path the CMS context service supplies, or other packages, so a dependency is expressed by
 * listing the prerequisite package ahead of the files that need it. Static readonly fields are
 * built once, when their declaring type is initialized, while static properties build a new
 * package tree on every read. Two components, ThemeRollerResolver and CurrentCulture, choose their
 * file only when Register is called, from UI configuration or from the thread culture and the
 * files on disk. Field initializers run in declaration order, so a field that lists another field
 * of the same class must stay declared below it.
 */
namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Threading;
    using System.Web;
    using System.Web.UI;


    /// <summary>
    /// Defines known packages of JavaScript, CSS and other files and how to register 
    /// them on a <see cref="System.Web.UI.Control"/>.
    /// 
    /// <example>
    /// To register Jallavik's core JavaScript, specify a type of 
    /// <see cref="Jallavik.Cms.Framework.UI.Packages.Jallavik.Core"/>.
    /// 
    /// <code lang="xml">
    /// Jallavik:Package runat="server" Type="{x:Static PackageNamespace:Packages.Jallavik.Core}"
    /// </code>
    /// </example>
    /// </summary>
    public class Packages : IntellisenseBlocker
    {
        /// <summary>
        /// Root for the Jallavik script and style folders, the jQuery plugin scripts, Blueprint,
        /// the Microsoft scripts and RequireJS; it returns the context service's UIPath under
        /// another name.
        /// </summary>
        internal static string BasePath
        {
            get
            {
                // Nothing is cached: every read calls ServiceFactory.CreateCmsContextService
                // again. Paths are joined by plain concatenation with segments that start with
                // "/", so a UIPath of "/cms/UI" gives "/cms/UI/js/Jallavik/Jallavik.WebForms.js",
                // and a root that already ends in "/" would produce a doubled slash.
                return ServiceFactory.CreateCmsContextService().UIPath;
            }
        }

        /// <summary>
        /// Root for the UX boot script and the QUnit test files. Jallavik.UX is a static field and
        /// captures this value once, while Testing.QUnit reads it again on every access.
        /// </summary>
        internal static string SitePath
        {
            get
            {
                return ServiceFactory.CreateCmsContextService().SitePath;
            }
        }

        /// <summary>
        /// Root for the vendor copies of jQuery, jQuery Migrate, jQuery UI, blockUI and
        /// jallavik.js.
        /// </summary>
        internal static string UXPath
        {
            get
            {
                return ServiceFactory.CreateCmsContextService().UXPath;
            }
        }

        /// <summary>
        /// Root for the legacy Workarea menu, tooltip and workarea scripts and stylesheets, and for
        /// the IE7-and-earlier file-type stylesheet.
        /// </summary>
        internal static string WorkareaPath
        {
            get
            {
                return ServiceFactory.CreateCmsContextService().WorkareaPath;
            }
        }

        /// <summary>
        /// A new package is built on each read. Static fields that list JallavikCoreJS keep the
        /// instance that existed when their type was initialized, while property packages get a new
        /// one each time they are read.
        /// </summary>
        public static Package JallavikCoreJS
        {
            // This getter reads Packages.jQuery.Core and Jallavik.Core, so on the first read at
            // the latest it forces both nested types to initialize. The Jallavik type then runs
            // every field initializer below it, and several of those call this getter again. That
            // nested call sees a non-null Jallavik.Core only because Core is declared above JSON,
            // Namespace and the other fields that read it.
            get
            {
                // jQuery core is listed before the Jallavik core scripts, so jQuery is registered
                // ahead of the Jallavik scripts that are listed after it.
                return new CorePackage()
                {
                    Components = new List<Component>() 
                    { 
                        Packages.jQuery.Core, 
                        Jallavik.Core
                    }
                };
            }
        }

        /// <summary>
        /// Defines known packages of Jallavik JavaScript and CSS files.
        /// </summary>
        public class Jallavik : IntellisenseBlocker
        {
            /// <summary>
            /// The private constructor leaves no way to create an instance from outside the class,
            /// so the class only holds static packages and nested groups.
            /// </summary>
            private Jallavik()
            {
            }

            /// <summary>
            /// Creates a <see cref="JavaScript"/> element for the specified 
            /// Jallavik JavaScript library.
            /// </summary>
            /// <param name="id">The name of the library, exclusive of the 
            /// <c>.Jallavik</c> namespace and the .js extension.</param>
            /// <returns>The newly-created <see cref="JavaScript"/> element.</returns>
            internal static JavaScript CreateJS(string id)
            {
                // Example: an id of "JSON" resolves to BasePath + "/js/Jallavik/Jallavik.JSON.js".
                return JavaScriptResolver.Create(BasePath + "/js/Jallavik/Jallavik." + id + ".js");
            }

            /// <summary>
            /// Creates a <see cref="Css"/> element for the specified 
            /// Jallavik CSS file.
            /// </summary>
            /// <param name="id">The name of the CSS file, exclusive of the 
            /// <c>.Jallavik</c> namespace and the .css extension.</param>
            /// <returns>The newly-created <see cref="Css"/> element.</returns>
            internal static Css CreateCss(string id)
            {
                // Example: an id of "Menu" resolves to BasePath +
                // "/css/Jallavik/Jallavik.Menu.css", targeting all browsers with an empty media
                // value.
                return CssResolver.Create(BasePath + "/css/Jallavik/Jallavik." + id + ".css", BrowserTarget.All, string.Empty);
            }

            /// <summary>
            /// Defines the Jallavik "core" JavaScript packages; when you use this 
            /// package, you should NOT also use <see cref="Packages.JallavikCoreJS"/>.
            /// </summary>
            internal static readonly Package Core = new Package()
            {
                Components = new List<Component> {
                    JavaScriptResolver.Create(UXPath + "/vendor/Jallavik/jallavik.js"),
                    JavaScriptResolver.Create(BasePath + "/js/Jallavik/Jallavik.WebForms.js")  
                }
            };

            /// <summary>
            /// Holds stylesheets only, with no script dependency. The base jallavik-ui.css targets
            /// every browser, and the second file is restricted to
            /// BrowserTarget.LessThanEqualToFF3_1 and listed after it.
            /// </summary>
            public static readonly Package CssFrameworkBase = new Package()
            {
                Components = new List<Component>()
                {
                    CssResolver.Create(BasePath + "/css/Jallavik/jallavik-ui.css", BrowserTarget.All, ""),
                    CssResolver.Create(BasePath + "/css/Jallavik/jallavik-ui.ff.3.1.css", BrowserTarget.LessThanEqualToFF3_1, "")
                }
            };

            /// <summary>
            /// Mixes two roots. fileTypes.css comes from BasePath for all browsers, while
            /// jallavik.filetypes.css comes from WorkareaPath and is limited to
            /// BrowserTarget.LessThanEqualToIE7.
            /// </summary>
            public static readonly Package FileTypes = new Package()
            {
                Components = new List<Component>()
                {
                    CssResolver.Create(BasePath + "/css/Jallavik/fileTypes.css", BrowserTarget.All, ""),
                    CssResolver.Create(WorkareaPath + "/csslib/jallavik.filetypes.css", BrowserTarget.LessThanEqualToIE7, "")
                }
            };

            /// <summary>
            /// Static fields in this class read the path properties and JallavikCoreJS once, when
            /// the type is initialized; later changes to the context paths do not reach these
            /// packages.
            /// </summary>
            public static readonly Package JSON = new Package()
            {
                Components = new List<Component>()
                {
                    JallavikCoreJS,
                    CreateJS("JSON")
                }
            };

            /// <summary>
            /// Like JSON, pairs the core package with one library built by CreateJS, here
            /// Jallavik.Namespace.js. The Hide, Show, Toggle and ComparisonHelpers packages list
            /// this field as a dependency.
            /// </summary>
            public static readonly Package Namespace = new Package()
            {
                Components = new List<Component>() 
                {  
                    JallavikCoreJS,
                    CreateJS("Namespace") 
                }
            };

            /// <summary>
            /// Resolves to BasePath + "/js/Jallavik/Jallavik.Querystring.js" behind the core
            /// scripts. No other package in the catalog lists it.
            /// </summary>
            public static readonly Package Querystring = new Package()
            {
                Components = new List<Component>() 
                { 
                    JallavikCoreJS,
                    CreateJS("Querystring") 
                }
            };

            /// <summary>
            /// StringObject and Xml name this field in their own initializers, and static field
            /// initializers run in declaration order. RegExp therefore has to stay declared above
            /// both; if it moved below them, they would capture null in its place.
            /// </summary>
            public static readonly Package RegExp = new Package()
            {
                Components = new List<Component>() 
                {  
                    JallavikCoreJS,
                    CreateJS("RegExp") 
                }
            };

            /// <summary>
            /// String reaches the core scripts through RegExp, which lists JallavikCoreJS itself,
            /// so RegExp's script comes before String's.
            /// </summary>
            public static readonly Package StringObject = new Package()
            {
                Components = new List<Component>() 
                { 
                    RegExp,
                    CreateJS("String") 
                }
            };

            /// <summary>
            /// Built on RegExp rather than on the core package directly, so its components unfold
            /// to the core scripts, Jallavik.RegExp.js and then Jallavik.Xml.js.
            /// </summary>
            public static readonly Package Xml = new Package()
            {
                Components = new List<Component>() 
                { 
                    RegExp,
                    CreateJS("Xml") 
                }
            };

            /// <summary>
            /// Stands apart from the core package: a single boot script under SitePath + "/UX",
            /// with no jQuery or Jallavik core component listed.
            /// </summary>
            public static readonly Package UX = new Package()
            {
                Components = new List<Component>()
                {
                    JavaScriptResolver.Create(SitePath + "/UX/boot.js")
                }
            };
        
            /// <summary>
            /// Defines known packages of Jallavik JavaScript and CSS files for 
            /// prebuilt controls.
            /// </summary>
            public class Controls : IntellisenseBlocker
            {
                /// <summary>
                /// Groups packages for the ZenteTo controls. Every package it defines, in its
                /// nested classes as well, is a property, so each read returns a newly built
                /// package tree.
                /// </summary>
                public class ZenteTo : IntellisenseBlocker
                {
                    /// <summary>
                    /// Private, so ZenteTo itself cannot be instantiated from outside the class.
                    /// </summary>
                    private ZenteTo()
                    {
                    }

                    /// <summary>
                    /// The listed order places the core scripts, JSON and the jQuery UI Widget
                    /// package first, then the column-resize and fixed-header scripts, then the
                    /// grid script itself, and the ThemeRoller stylesheet last.
                    /// </summary>
                    public static Package Grid
                    {
                        get
                        {
                            // The "Components = { ... }" form is a nested collection initializer.
                            // It calls Add on the collection the new Package already exposes
                            // instead of assigning a new List, so it depends on Package having
                            // created that collection.
                            return new Package()
                            {
                                Components =
                                {
                                    Packages.JallavikCoreJS,
                                    Packages.Jallavik.JSON,
                                    Packages.jQuery.jQueryUI.Widget,
                                    JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.Grid.ColResizable.js"),
                                    JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.Grid.FixedHeaderTable.js"),
                                    JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.Grid.js"),
                                    Packages.jQuery.jQueryUI.ThemeRoller
                                }
                            };
                        }
                    }

                    /// <summary>
                    /// Mirrors Grid but uses the GridView-named scripts. The field-type packages
                    /// below build on GridViewCore.
                    /// </summary>
                    public class GridView : IntellisenseBlocker
                    {
                        /// <summary>
                        /// Compared with Grid, this adds jallavik-ui-gridview.css after the three
                        /// GridView scripts and before ThemeRoller.
                        /// </summary>
                        public static Package GridViewCore
                        {
                            get
                            {
                                return new Package()
                                {
                                    Components =
                                    {
                                        Packages.JallavikCoreJS,
                                        Packages.Jallavik.JSON,
                                        Packages.jQuery.jQueryUI.Widget,
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.GridView.ColResizable.js"),
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.GridView.FixedHeaderTable.js"),
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.GridView.js"),
                                        CssResolver.Create(BasePath + "/css/Jallavik/Controls/jallavik-ui-gridview.css", BrowserTarget.All, ""),
                                        Packages.jQuery.jQueryUI.ThemeRoller
                                    }
                                };
                            }
                        }

                        /// <summary>
                        /// Inside GridView the bare name GridViewCore is the property above, so
                        /// each read of CheckBoxField also builds a new GridViewCore. The core
                        /// package is listed both directly and again inside GridViewCore.
                        /// </summary>
                        public static Package CheckBoxField
                        {
                            get
                            {
                                return new Package()
                                {
                                    Components =
                                    {
                                        Packages.JallavikCoreJS,
                                        GridViewCore,
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.GridView.CheckBoxField.js")
                                    }
                                };
                            }
                        }

                        /// <summary>
                        /// Same structure as CheckBoxField, ending with the RadioButtonField
                        /// script.
                        /// </summary>
                        public static Package RadioButtonField
                        {
                            get
                            {
                                return new Package()
                                {
                                    Components = 
                                    {
                                        Packages.JallavikCoreJS,
                                        GridViewCore,
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.GridView.RadioButtonField.js")
                                    }
                                };
                            }
                        }

                        /// <summary>
                        /// Same structure as CheckBoxField, ending with the SelectListField script.
                        /// </summary>
                        public static Package SelectListField
                        {
                            get
                            {
                                return new Package()
                                {
                                    Components =
                                    {
                                        Packages.JallavikCoreJS,
                                        GridViewCore,
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Jallavik.Controls.ZenteTo.GridView.SelectListField.js")
                                    }
                                };
                            }
                        }
                    }

                    /// <summary>
                    /// Defines Jallavik JavaScript Modules
                    /// </summary>
                    [Browsable(false)]
                    [EditorBrowsable(EditorBrowsableState.Never)]
                    public class JavaScriptModules : IntellisenseBlocker
                    {
                        /// <summary>
                        /// The attributes on this class keep it out of designer property grids and
                        /// IntelliSense lists, and the private constructor blocks instantiation
                        /// from outside.
                        /// </summary>
                        private JavaScriptModules()
                        {
                        }

                        /// <summary>
                        /// Hide, Show and Toggle each depend on Namespace, which already includes
                        /// JallavikCoreJS, so the core scripts appear more than once in the
                        /// dependency tree.
                        /// </summary>
                        public static Package Hide
                        {
                            // Reads Packages.Jallavik.Namespace, a static field, so every Hide
                            // package built here shares that one Namespace instance while getting
                            // its own new core package.
                            get
                            {
                                // The package is returned directly with no caching, so two reads
                                // yield two distinct Package objects.
                                return new Package()
                                {
                                    Components =
                                    {
                                        Packages.JallavikCoreJS,
                                        Packages.Jallavik.Namespace,
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/JavaScriptModules/hide.js")
                                    }
                                };
                            }
                        }

                        public static Package Show
                        {
                            // Show follows Hide's layout; only the last script, show.js, differs.
                            get
                            {
                                return new Package()
                                {
                                    Components =
                                    {
                                        Packages.JallavikCoreJS,
                                        Packages.Jallavik.Namespace,
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/JavaScriptModules/show.js")
                                    }
                                };
                            }
                        }

                        public static Package Toggle
                        {
                            // Toggle follows the same layout, with toggle.js last.
                            get
                            {
                                return new Package()
                                {
                                    Components =
                                    {
                                        Packages.JallavikCoreJS,
                                        Packages.Jallavik.Namespace,
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/JavaScriptModules/toggle.js")
                                    }
                                };
                            }
                        }
                    }

                    /// <summary>
                    /// Holds the ZenteTo validation helpers. Inside it, the bare name
                    /// JallavikCoreJS still resolves through the enclosing classes to
                    /// Packages.JallavikCoreJS.
                    /// </summary>
                    public class Validation : IntellisenseBlocker
                    {
                        private Validation()
                        {
                        }

                        /// <summary>
                        /// Components are listed as the core scripts, then the Globalization plugin
                        /// (which itself appends the culture file chosen by CurrentCulture), then
                        /// Namespace, then the comparison helper script. The helper script
                        /// therefore comes after the culture-specific file.
                        /// </summary>
                        public static Package ComparisonHelpers
                        {
                            get
                            {
                                return new Package()
                                {
                                    Components =
                                    {
                                        JallavikCoreJS,
                                        Packages.jQuery.Plugins.Globalization,
                                        Packages.Jallavik.Namespace,
                                        JavaScriptResolver.Create(BasePath + "/js/Jallavik/Controls/ZenteTo/Validation/Jallavik.Controls.Validation.ComparisonHelpers.js")
                                           
                                    }
                                };
                            }
                        }
                    }
                }
            }

            /// <summary>
            /// Defines Jallavik's Context objects and variables.
            /// </summary>
            public class Context : IntellisenseBlocker
            {
                /// <summary>
                /// Each of these four fields is one shared DynamicComponent instance, told through
                /// DyanmicScript which DynamicScriptItem to produce. Each field name matches the
                /// enum member it selects.
                /// </summary>
                public static readonly DynamicComponent Cms = new DynamicComponent()
                {
                    DyanmicScript = DynamicComponent.DynamicScriptItem.Cms
                };

                /// <summary>
                /// Listed by Validation_CreditCardTypes and Validation_DateByFormat ahead of their
                /// scripts.
                /// </summary>
                public static readonly DynamicComponent Localization = new DynamicComponent()
                {
                    DyanmicScript = DynamicComponent.DynamicScriptItem.Localization
                };

                /// <summary>
                /// No package in this catalog lists User; it can only be used through this field.
                /// </summary>
                public static readonly DynamicComponent User = new DynamicComponent()
                {
                    DyanmicScript = DynamicComponent.DynamicScriptItem.User
                };

                /// <summary>
                /// PageBuilder, like User, is not listed by any package here.
                /// </summary>
                public static readonly DynamicComponent PageBuilder = new DynamicComponent()
                {
                    DyanmicScript = DynamicComponent.DynamicScriptItem.PageBuilder
                };
            }

            /// <summary>
            /// Defines known packages of JavaScript, CSS and other files 
            /// specific to Jallavik's legacy Workarea.
            /// </summary>
            public class Workarea : IntellisenseBlocker
            {
                /// <summary>
                /// Private, so Workarea only exposes its static Core package.
                /// </summary>
                private Workarea()
                {
                }

                /// <summary>
                /// The primary script and style resources for the Jallavik CMS400.NET workarea
                /// </summary>
                public static readonly Package Core = new Package()
                {
                    Components = new List<Component>() 
                    { 
                        JallavikCoreJS,
                        /* Menu Scripts */
                        JavaScriptResolver.Create(WorkareaPath + "/wamenu/includes/com.jallavik.ui.menu.js"),

                        /* Tooltip Scripts */
                        JavaScriptResolver.Create(WorkareaPath + "/java/plugins/jallavik-workarea-tooltip.js"),

                        /* Underline Rollover Script */
                        JavaScriptResolver.Create(WorkareaPath + "/java/plugins/jallavik-workarea-underlineRollover.js"), 

                        /* Workarea Scripts */
                        JavaScriptResolver.Create(WorkareaPath + "/java/jallavik.workarea.js"),

                        /* Jallavik ThemeRoller */
                        Packages.jQuery.jQueryUI.ThemeRoller,

                        /* Legacy CMS400.Net Workarea Styles */
                        CssResolver.Create(WorkareaPath + "/csslib/jallavik.workarea.css", BrowserTarget.All, ""),
                        CssResolver.Create(WorkareaPath + "/csslib/jallavik.workarea.ie.css", BrowserTarget.LessThanEqualToIE7, ""),
                        CssResolver.Create(WorkareaPath + "/csslib/jallavik.workarea.print.css", BrowserTarget.All, "print")
                    }
                };
            }
        }

        /// <summary>
        /// Defines known packages of jQuery and CSS files.
        /// </summary>
        public class jQuery : IntellisenseBlocker
        {
            /// <summary>
            /// Private. This group's own package, Core, is internal and is pulled in by
            /// Packages.JallavikCoreJS rather than named from outside the assembly.
            /// </summary>
            private jQuery()
            {
            }

            /// <summary>
            /// Defines the core verisons of the jQuery and jQuery Migrate script.
            /// </summary>
            internal static readonly Package Core = new Package()
            {
                Components = new List<Component>()
                {
                    JavaScriptResolver.Create(UXPath + "/vendor/jQuery/jquery.min.js"),
                    JavaScriptResolver.Create(UXPath + "/vendor/jQuery/jquery.migrate.js")
                }
            };

            /// <summary>
            /// Defines known packages of jQuery User Interface plugin scripts, CSS and other files.
            /// </summary>
            public class jQueryUI : IntellisenseBlocker
            {
                /// <summary>
                /// Private constructor of the jQuery UI group. Every widget package below names
                /// Complete, the single jquery-ui-complete.js script, instead of a per-widget file.
                /// Most have only the core package and Complete, while the styled widgets add
                /// ThemeRoller and Datepicker and Spinner also add Globalization.
                /// </summary>
                private jQueryUI()
                {
                }

                /// <summary>
                /// Each read wraps a new ThemeRollerResolver in a new package. The static fields
                /// Accordion through Tooltip each capture one such resolver at initialization, yet
                /// the stylesheet decision is still made per registration, because the resolver
                /// reads the configuration inside Register.
                /// </summary>
                public static Package ThemeRoller
                {
                    get
                    {
                        // The package holds nothing but the resolver, so when the default theme is
                        // switched off, registering it adds nothing at all.
                        return new Package()
                        {
                            Components = 
                            { 
                                new ThemeRollerResolver()
                            }
                        };
                    }
                }

                /// <summary>
                /// Defines the complete version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Complete = new Package()
                {
                    Components = new List<Component>()
                    {
                        JavaScriptResolver.Create(UXPath + "/vendor/jQuery/ui/js/jquery-ui-complete.js")
                    }
                };

                /// <summary>
                /// Defines the jQuery Core targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Core = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete
                    }
                };

                /// <summary>
                /// Defines the jQuery Widget targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Widget = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete
                    }
                };

                /// <summary>
                /// Defines the jQuery Mouse targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Mouse = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete
                    }
                };

                /// <summary>
                /// Defines the jQuery Position targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Position = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete
                    }
                };

                /// <summary>
                /// Defines the jQuery Draggable targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Draggable = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete
                    }
                };

                /// <summary>
                /// Defines the jQuery Droppable targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Droppable = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete
                    }
                };

                /// <summary>
                /// Defines the jQuery Resizable targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Resizable = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete
                    }
                };

                /// <summary>
                /// Defines the jQuery Selectable targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Selectable = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete
                    }
                };

                /// <summary>
                /// Defines the jQuery Sortable targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Sortable = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete
                    }
                };

                /// <summary>
                /// Defines the jQuery Accordion targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Accordion = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Defines the jQuery Autocomplete targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Autocomplete = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Defines the jQuery Button targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Button = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Defines the jQuery Datepicker targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Datepicker = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        Packages.jQuery.Plugins.Globalization,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Defines the jQuery Dialog targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Dialog = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Defines the jQuery Progressbar targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Progressbar = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Defines the jQuery Slider targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Slider = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Defines the jQuery Spinner targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Spinner = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        Packages.jQuery.Plugins.Globalization,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Defines the jQuery Tabs targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Tabs = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Defines the jQuery Tooltip targeted version of the jQuery UI libraries.
                /// </summary>
                public static readonly Package Tooltip = new Package()
                {
                    Components = new List<Component>()
                    {
                        JallavikCoreJS,
                        Complete,
                        ThemeRoller
                    }
                };

                /// <summary>
                /// Derives from Css but carries no path of its own. Its Register looks up the
                /// configured ThemeRoller stylesheet each time it is called.
                /// </summary>
                public class ThemeRollerResolver : Css
                {
                    /// <summary>
                    /// Returns CssResolver.Empty when the default theme is turned off, and
                    /// otherwise a Css for DefaultThemeRollerPath that targets all browsers with no
                    /// media value.
                    /// </summary>
                    private Css LoadThemeRoller
                    {
                        get
                        {
                            var uiConfigurationService = ServiceFactory.CreateUiConfigurationService();
                            var css = CssResolver.Empty;
                            if (uiConfigurationService.LoadDefaultThemeRollerTheme)
                            {
                                css = CssResolver.Create(uiConfigurationService.DefaultThemeRollerPath, BrowserTarget.All, "");
                            }
                            return css;
                        }
                    }

                    /// <summary>
                    /// Overrides registration so the choice happens on each call. When
                    /// LoadDefaultThemeRollerTheme is true, a Css for DefaultThemeRollerPath is
                    /// created and registered on the control with the same aggregate and prepend
                    /// flags. When it is false, nothing is added to the control.
                    /// </summary>
                    internal override void Register(Control control, bool aggregate, bool prepend)
                    {
                        // The configuration service is requested from ServiceFactory on each
                        // Register call, so the flag and path come from what the factory returns
                        // at that moment, not from when the package was built.
                        var uiConfigurationService = ServiceFactory.CreateUiConfigurationService();
                        if (uiConfigurationService.LoadDefaultThemeRollerTheme)
                        {
                            // The created Css is not stored; a new one is made for every
                            // registration.
                            CssResolver.Create(uiConfigurationService.DefaultThemeRollerPath, BrowserTarget.All, "").Register(control, aggregate, prepend);
                        }
                    }
                }

                /// <summary>
                /// Defines packages of JavaScript associated with jQuery UI effects.
                /// </summary>
                public class Effects : IntellisenseBlocker
                { 
                    /// <summary>
                    /// Private constructor of the effects group. Every package in it, Core and All
                    /// included, has the same two components: JallavikCoreJS and then the Complete
                    /// field of jQueryUI.
                    /// </summary>
                    private Effects()
                    {
                    }

                    /// <summary>
                    /// Defines the jQuery Effects Core targeted version of the jQuery UI libraries.
                    /// </summary>
                    public static readonly Package Core = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    /// <summary>
                    /// Complete belongs to the enclosing jQueryUI class, which is a separate type
                    /// from Effects, so reading it from here initializes jQueryUI if it has not
                    /// been initialized already.
                    /// </summary>
                    public static readonly Package Blind = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    /// <summary>
                    /// Bounce, like its neighbours, adds no file of its own beyond the complete
                    /// jQuery UI script.
                    /// </summary>
                    public static readonly Package Bounce = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Clip = new Package()
                    {
                        Components = new List<Component>() 
                        { 
                            JallavikCoreJS, 
                            Packages.jQuery.jQueryUI.Complete 
                        }
                    };

                    public static readonly Package Drop = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Explode = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Fade = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Fold = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Highlight = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Pulsate = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS, 
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Scale = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Shake = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Slide = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };

                    public static readonly Package Transfer = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete 
                        }
                    };

                    /// <summary>
                    /// All is built exactly like each single effect, so registering All adds no
                    /// file that Blind or Fade would not.
                    /// </summary>
                    public static readonly Package All = new Package()
                    {
                        Components = new List<Component>()
                        {
                            JallavikCoreJS,
                            Packages.jQuery.jQueryUI.Complete
                        }
                    };
                }
            }

            /// <summary>
            /// Defines known packages of Jallavik jQuery plugins files.
            /// </summary>
            public class Plugins : IntellisenseBlocker
            {
                /// <summary>
                /// Private constructor of the plugins group. Its packages are properties, except
                /// for the internal JallavikExtensions field.
                /// </summary>
                private Plugins()
                {
                }

                /// <summary>
                /// Apart from Globalization, which adds a culture component, the properties from
                /// here through Validation each pair a new core package with one plugin script.
                /// </summary>
                public static Package Alphanumeric
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Packages.JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-alphanumeric.js")
                            }
                        };
                    }
                }

                public static Package BindReturnKey
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Packages.JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-bindReturnKey.js")
                            }
                        };
                    }
                }

                public static Package BGIframe
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Packages.JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-bgiframe.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// BlockUI is the one simple plugin taken from UXPath's vendor folder rather than
                /// from BasePath + "/js/jQuery/Plugins".
                /// </summary>
                public static Package BlockUI
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Packages.JallavikCoreJS,
                                JavaScriptResolver.Create(UXPath + "/vendor/jQuery/plugins/blockUI/jquery.blockui.js")
                            }
                        };
                    }
                }

                public static Package Cookie
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Packages.JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-cookie.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// Three components, in order: the core scripts, the jallavik-jquery.global.js
                /// plugin, then a new CurrentCulture component, so the culture file is listed
                /// behind the plugin.
                /// </summary>
                public static Package Globalization
                {
                    get
                    {
                        return new Package()
                        {
                            Components = 
                            {
                                Packages.JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-jquery.global.js"),
                                new Packages.jQuery.Plugins.CurrentCulture()
                            }
                        };
                    }
                }

                /// <summary>
                /// A JavaScript component with no fixed path. Its Register picks a culture file
                /// when it is called, from the current thread's culture and the files present on
                /// disk, and registers nothing when none is found.
                /// </summary>
                public class CurrentCulture : JavaScript
                {
                    /// <summary>
                    /// Must run during a request, because the existence check maps each candidate
                    /// through HttpContext.Current.Server.MapPath, and HttpContext.Current is null
                    /// outside a request.
                    /// </summary>
                    internal override void Register(Control control, bool aggregate, bool prepend)
                    {
                        // The file is chosen from CurrentCulture, the thread's formatting culture,
                        // not from CurrentUICulture.
                        CultureInfo currentCulture = Thread.CurrentThread.CurrentCulture;

                        // Format template whose {0} receives each candidate culture name. The same
                        // formatted string goes to MapPath for the existence check and, unchanged,
                        // to JavaScriptResolver.Create.
                        string JS = BasePath + "/js/jQuery/Plugins/globinfo/jallavik.glob.{0}.js";

                        // Candidate order is the full culture name, then the two-letter language,
                        // then "en-US". For a thread culture of "fr-CA" the probes are
                        // jallavik.glob.fr-CA.js, jallavik.glob.fr.js and jallavik.glob.en-US.js,
                        // and the first file that exists on disk wins.
                        List<string> cultures = new List<string>();
                        // For the invariant culture, Name is empty, which yields the probe
                        // "jallavik.glob..js".
                        cultures.Add(currentCulture.Name);
                        // For a neutral culture such as "de", this repeats Name, so the same file
                        // is probed twice at the cost of one extra existence check.
                        cultures.Add(currentCulture.TwoLetterISOLanguageName);
                        // "en-US" is the last fallback; if its file is also absent, path stays
                        // empty.
                        cultures.Add("en-US");

                        string path = string.Empty;
                        // Candidates are tried in list order and the loop stops at the first
                        // match, so an existing specific-culture file is chosen over the language
                        // file.
                        foreach (string item in cultures)
                        {
                            // The check runs against the physical path that MapPath derives from
                            // the virtual one, while the path that gets registered stays virtual.
                            if (System.IO.File.Exists(HttpContext.Current.Server.MapPath(string.Format(JS, item))))
                            {
                                path = string.Format(JS, item);
                                break;
                            }
                        }

                        // An empty path means no candidate existed, so this component adds nothing
                        // to the control.
                        if (!string.IsNullOrEmpty(path))
                        {
                            // The chosen path is passed to JavaScriptResolver.Create and
                            // registered with the same aggregate and prepend flags this component
                            // received.
                            JavaScriptResolver.Create(path).Register(control, aggregate, prepend);
                        }
                    }
                }

                /// <summary>
                /// Here the bare JallavikCoreJS resolves to Packages.JallavikCoreJS, the same
                /// property that the qualified form above names.
                /// </summary>
                public static Package InfieldLabels
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-infieldlabels.js")
                            }
                        };
                    }
                }

                public static Package MaskedInput
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-maskedInput.js")
                            }
                        };
                    }
                }

                public static Package Mousewheel
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-mousewheel.js")
                            }
                        };
                    }
                }

                public static Package Tmpl
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-tmpl.js")
                            }
                        };
                    }
                }

                public static Package ToTop
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-toTop.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// Base package for the additional validation methods. Because they reference it as
                /// a property, each of them builds its own new Validation package, and with it its
                /// own core package.
                /// </summary>
                public static Package Validation
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-validate.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// The additional validation methods list the base Validation package first, so
                /// their scripts are placed after jallavik-validate.js.
                /// </summary>
                public static Package Validation_AllLowerCase
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-allLowerCase.js")
                            }
                        };
                    }
                }

                public static Package Validation_AllUpperCase
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-allUpperCase.js")
                            }
                        };
                    }
                }

                public static Package Validation_AlphaOnly
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-alphaOnly.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// Besides the base validation package, lists the jQuery UI Datepicker field and
                /// the Localization context component, all ahead of the credit-card script.
                /// Datepicker is a shared static package that brings Complete, the Globalization
                /// plugin and ThemeRoller.
                /// </summary>
                public static Package Validation_CreditCardTypes
                {
                    get
                    {
                        return new Package()
                        {
                            Components = 
                            {
                                Validation,
                                Packages.jQuery.jQueryUI.Datepicker,
                                Packages.Jallavik.Context.Localization,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-creditCardTypes.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// Same dependency set as Validation_CreditCardTypes, ending with the
                /// date-by-format script.
                /// </summary>
                public static Package Validation_DateByFormat
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Validation,
                                Packages.jQuery.jQueryUI.Datepicker,
                                Packages.Jallavik.Context.Localization,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-dateByFormat.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// Only the base validation package is listed here; the Datepicker package is not
                /// pulled in.
                /// </summary>
                public static Package Validation_DatpickerRequiredOverride
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-datepickerRequiredOverride.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// From here through ZipRange, except VINUS, each property has the same two
                /// entries: the base Validation package, then one script from the
                /// AdditionalValidationMethods folder.
                /// </summary>
                public static Package Validation_Decimal
                {
                    get
                    {
                        return new Package()
                        {
                            Components = 
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-decimal.js")
                            }
                        };
                    }
                }

                public static Package Validation_EmailList
                {
                    get
                    {
                        return new Package()
                        {
                            Components = 
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-emailList.js")
                            }
                        };
                    }
                }

                public static Package Validation_Integer
                {
                    get
                    {
                        return new Package()
                        {
                            Components = 
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-integer.js")
                            }
                        };
                    }
                }

                public static Package Validation_LettersWithBasicPunc
                {
                    get
                    {
                        return new Package()
                        {
                            Components = 
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-lettersWithBasicPunc.js")
                            }
                        };
                    }
                }

                public static Package Validation_NotJustWhiteSpace
                {
                    get
                    {
                        return new Package()
                        {
                            Components = 
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-notJustWhiteSpace.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// Depends on the jQuery validation base only, not on the Jallavik RegExp package.
                /// </summary>
                public static Package Validation_RegExp
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-regExp.js")
                            }
                        };
                    }
                }

                public static Package Validation_SocialSecurityNumber
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-socialSecurityNumber.js")
                            }
                        };
                    }
                }

                public static Package Validation_Time
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-time.js")
                            }
                        };
                    }
                }

                public static Package Validation_URLSchema
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-urlSchema.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// Unlike the other Validation_ properties, this one skips the base Validation
                /// package and loads jallavik-vinUS.js from the plugins folder itself rather than
                /// from AdditionalValidationMethods.
                /// </summary>
                public static Package Validation_VINUS
                {
                    get
                    {
                        return new Package()
                        {
                            Components =
                            {
                                Packages.JallavikCoreJS,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-vinUS.js")
                            }
                        };
                    }
                }

                public static Package Validation_ZipRange
                {
                    get
                    {
                        return new Package()
                        {
                            Components = 
                            {
                                Validation,
                                JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/AdditionalValidationMethods/jallavik-validate-zipRange.js")
                            }
                        };
                    }
                }

                /// <summary>
                /// Internal and built once when Plugins is initialized. It uses the
                /// add-to-existing-collection initializer on a field and lists no core package,
                /// unlike the properties above.
                /// </summary>
                internal static readonly Package JallavikExtensions = new Package()
                {
                    Components = 
                    {
                        JavaScriptResolver.Create(BasePath + "/js/jQuery/Plugins/jallavik-coreExtensions.js")
                    }
                };
            }
        }

        /// <summary>
        /// Defines known packages of the Blueprint CSS framework.
        /// </summary>
        public class Blueprint : IntellisenseBlocker
        {
            /// <summary>
            /// Private constructor of the Blueprint group. These packages are stylesheets only, all
            /// under BasePath + "/css/Blueprint/v1.0/blueprint/src".
            /// </summary>
            private Blueprint()
            {
            }

            /// <summary>
            /// Screen targets all browsers with no media value.
            /// </summary>
            public static readonly Package Screen = new Package()
            {
                Components = new List<Component> 
                { 
                    CssResolver.Create(BasePath + "/css/Blueprint/v1.0/blueprint/src/screen.css", BrowserTarget.All, "")
 
                }
            };

            /// <summary>
            /// The IE stylesheet is limited by BrowserTarget.AllIE rather than by a media value.
            /// </summary>
            public static readonly Package Ie = new Package()
            {
                Components = new List<Component>
                { 
                    CssResolver.Create(BasePath + "/css/Blueprint/v1.0/blueprint/src/ie.css", BrowserTarget.AllIE, "")
                }
            };

            /// <summary>
            /// print.css is the only Blueprint file given a media value, "print".
            /// </summary>
            public static readonly Package Print = new Package()
            {
                Components = new List<Component> 
                { 
                    CssResolver.Create(BasePath + "/css/Blueprint/v1.0/blueprint/src/print.css", BrowserTarget.All, "print")
                }
            };

            /// <summary>
            /// Forms, Grid, Reset and Typography are separate single-file packages that All does
            /// not include.
            /// </summary>
            public static readonly Package Forms = new Package()
            {
                Components = new List<Component> 
                { 
                    CssResolver.Create(BasePath + "/css/Blueprint/v1.0/blueprint/src/forms.css", BrowserTarget.All, "")
                }
            };

            public static readonly Package Grid = new Package()
            {
                Components = new List<Component> 
                { 
                    CssResolver.Create(BasePath + "/css/Blueprint/v1.0/blueprint/src/grid.css", BrowserTarget.All, "")
                }
            };

            public static readonly Package Reset = new Package()
            {
                Components = new List<Component> 
                { 
                    CssResolver.Create(BasePath + "/css/Blueprint/v1.0/blueprint/src/reset.css", BrowserTarget.All, "")
                }
            };

            public static readonly Package Typography = new Package()
            {
                Components = new List<Component> 
                { 
                    CssResolver.Create(BasePath + "/css/Blueprint/v1.0/blueprint/src/typography.css", BrowserTarget.All, "")
                }
            };

            /// <summary>
            /// Must stay declared below Screen, Ie and Print, which it reads during initialization.
            /// It lists those three packages in that order.
            /// </summary>
            public static readonly Package All = new Package()
            {
                Components = new List<Component>
                {
                    Screen, 
                    Ie,
                    Print
                }
            };
        }

        /// <summary>
        /// Defines known packages of Microsoft Silverlight.
        /// </summary>
        public class Microsoft : IntellisenseBlocker
        {
            /// <summary>
            /// Defines the Microsoft Silverlight scripts.
            /// </summary>
            public static readonly Package Silverlight = new Package()
            {
                Components = new List<Component>
                {
                    JavaScriptResolver.Create(BasePath + "/js/Microsoft/microsoft-silverlight.js"),
                    JavaScriptResolver.Create(BasePath + "/js/Microsoft/microsoft-onSilverlightError.js")
                }

            };
        }

        /// <summary>
        /// Defines known packages of the RequireJS framework files.
        /// </summary>
        public class RequireJs : IntellisenseBlocker
        {
            /// <summary>
            /// Private. The RequireJS core is a single script with no jQuery or Jallavik
            /// dependency.
            /// </summary>
            private RequireJs()
            {
            }

            /// <summary>
            /// Defines the RequireJS framework core.
            /// </summary>
            public static readonly Package Core = new Package()
            {
                Components = new List<Component>
                {
                    JavaScriptResolver.Create(BasePath + "/js/vendor/requirejs/require.js")
                }

            };
        }

        /// <summary>
        /// Defines known packages of testing frameworks.
        /// </summary>
        public class Testing : IntellisenseBlocker
        {
            /// <summary>
            /// Defines the QUnit testing framework.
            /// </summary>
            public static Package QUnit
            {
                // Built on every read from SitePath, so the test files come from the site root
                // rather than the UI root.
                get
                {
                    // The core scripts are listed before qunit.js and its stylesheet. The trailing
                    // comma after the last entry is permitted in a collection initializer.
                    return new Package()
                    {
                        Components =
                        {
                            Packages.JallavikCoreJS,
                            JavaScriptResolver.Create(SitePath + "/Tests/QUnit/qunit.js"),
                            CssResolver.Create(SitePath + "/Tests/QUnit/qunit.css", BrowserTarget.All, ""),
                        }
                    };
                }
            }
        }
    }
}
