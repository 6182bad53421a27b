namespace Mafia.Resources
{
    using System;

    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class AppResources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        // Public, so that LocalizedStrings can make one for the pages' bindings.
        public AppResources()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Mafia.Resources.AppResources", typeof(AppResources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Сообщения.
        /// </summary>
        public static string AppBarButtonMessages
        {
            get
            {
                return ResourceManager.GetString("AppBarButtonMessages", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Обновить.
        /// </summary>
        public static string AppBarButtonRefresh
        {
            get
            {
                return ResourceManager.GetString("AppBarButtonRefresh", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Написать.
        /// </summary>
        public static string AppBarButtonWriteMessage
        {
            get
            {
                return ResourceManager.GetString("AppBarButtonWriteMessage", resourceCulture);
            }
        }
    }
}
