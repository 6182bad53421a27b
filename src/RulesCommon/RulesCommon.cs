/*
 * Models rule rows and picks their display template. Data holds a Type, a title and an optional
 * module. MyTemplateSelector, used as a ContentControl, maps each new Data content to its Text or
 * Link template whenever the content changes.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Mafia.RulesCommon
{
    public class Data
    {
        /// <summary>
        /// TYPE_TEXT rows carry a null Module; TYPE_LINK rows carry the module name that is used
        /// for navigation.
        /// </summary>
        public const int TYPE_TEXT = 0;
        public const int TYPE_LINK = 1;

        public Data(int type, string title, string module)
        {
            Type = type;
            Title = title;
            Module = module;
        }

        public int Type { get; set; }
        public string Title { get; set; }
        public string Module { get; set; }
    }

    #region MyTemplateSelector

    public abstract class DataTemplateSelector : ContentControl
    {
        public virtual DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            return null;
        }

        protected override void OnContentChanged(object oldContent, object newContent)
        {
            base.OnContentChanged(oldContent, newContent);

            // The template is reselected on every content change; content that is not a Data, or
            // that has another Type, gets a null template from MyTemplateSelector.
            this.ContentTemplate = SelectTemplate(newContent, this);
        }
    }

    public class MyTemplateSelector : DataTemplateSelector
    {
        public DataTemplate Text { get; set; }
        public DataTemplate Link { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {

            Data itemData = item as Data;

            if (itemData != null)
            {
                switch (itemData.Type)
                {
                    case Data.TYPE_TEXT:
                        return this.Text;
                    case Data.TYPE_LINK:
                        return this.Link;
                }
            }

            return base.SelectTemplate(item, container);
        }
    }

    #endregion
}
