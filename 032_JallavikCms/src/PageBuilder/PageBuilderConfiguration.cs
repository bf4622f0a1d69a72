/*
 * Holds the page-builder settings that PageBuilderConfigReader fills. A configuration has size
 * types; each size type has named field groups and CSS file paths; each group holds fields.
 * DropDown, with its list of CSS class options, is the only field kind defined here. Every
 * constructor creates empty lists, so the reader can add items without null checks.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.PageBuilder
{
    [Serializable]
    public class PageBuilderConfiguration
    {
        public PageBuilderConfiguration() { Sizes = new List<SizeType>(); }
        public bool ResizeDraggingEnabled { get; set; }
        public List<SizeType> Sizes { get; set; }        
    }

    [Serializable]
    public class CssClass
    {
        public String Class { get; set; }
        public String Label { get; set; }
    }

    [Serializable]
    public class DropDown : IField
    {
        public String Label { get; set; }
        public String Name { get; set; }
        /// <summary>
        /// Constant tag naming the field kind, equal to the element name the reader matches.
        /// </summary>
        public String Type { get { return "DropDown"; } }
        public List<CssClass> Classes;
        public DropDown() { Classes = new List<CssClass>(); }
    }

    [Serializable]
    public class FieldGroup
    {
        public FieldGroup() { Fields = new List<IField>(); }
        public string Name { get; set; }
        public string Label { get; set; }
        public List<IField> Fields { get; set; }
    }

    [Serializable]
    public class SizeType
    {
        public SizeType() { Groups = new List<FieldGroup>(); CssFiles = new List<string>(); }
        public string Name { get; set; }
        public Units UnitType { get; set; }
        public string Label { get; set; }
        public bool Enabled { get; set; }
        public string DropZoneClass { get; set; }
        public string DropZoneOuterClass { get; set; }
        public string ColumnClass { get; set; }
        public List<FieldGroup> Groups { get; set; }
        public List<string> CssFiles { get; set; }
    }
}
