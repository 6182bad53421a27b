/*
 * Describes the rows of a mixed list and picks a display template for each row. Data carries a
 * numeric Type, an id, a label, a count string and a selection flag. MyTemplateSelector is hosted
 * as a ContentControl: each time its content changes, it reads Type and sets the matching template
 * from its three template properties, so header, activated and checkbox rows can share one list.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Mafia.ArtifactsCommon
{
    public class Data
    {
        /// <summary>
        /// These are the row kinds that MyTemplateSelector.SelectTemplate reads; a Type outside 0
        /// to 2 gets no template from it.
        /// </summary>
        public const int TYPE_HEADER = 0;
        public const int TYPE_ACTIVATED = 1;
        public const int TYPE_CHECKBOX = 2;

        public Data(int type, string id, string label, string count)
        {
            Type = type;
            Id = id;
            Label = label;
            Count = count;
        }

        public int Type { get; set; }
        public string Id { get; set; }
        public string Label { get; set; }
        public string Count { get; set; }
        public bool IsSelected { get; set; }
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

            // This runs after the base update, so the template always follows the new content;
            // with MyTemplateSelector, null or non-Data content yields a null template.
            this.ContentTemplate = SelectTemplate(newContent, this);
        }
    }

    public class MyTemplateSelector : DataTemplateSelector
    {
        public DataTemplate Header { get; set; }
        public DataTemplate ActivatedItem { get; set; }
        public DataTemplate CheckboxItem { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {

            Data itemData = item as Data;

            if (itemData != null)
            {
                switch (itemData.Type)
                {
                    case Data.TYPE_HEADER:
                        return this.Header;
                    case Data.TYPE_ACTIVATED:
                        return this.ActivatedItem;
                    case Data.TYPE_CHECKBOX:
                        return this.CheckboxItem;
                }
            }

            return base.SelectTemplate(item, container);
        }
    }

    #endregion
}
