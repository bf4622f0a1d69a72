/*
 * A targeting rule that matches when the current user's stored submission for one form field
 * equals a given value. The rule holds a form id, a field name and a value. Evaluate looks up that
 * field's submitted data for the current user and compares the first data item of the first result
 * with the value. Text and title are localized and rebuilt on each read.
 */
using System.Collections.Generic;
using System.ComponentModel.Composition;
using Jallavik.Cms.Common;



namespace Jallavik.Cms.Content.Targeting.Rules
{
    [ExportRuleTemplate(Order = 2400)]
    public class FormDataRuleTemplate : RuleTemplate
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        public FormDataRuleTemplate():base("formdata")
        {
        }
        private Dictionary<string, Field> _fields;
        private string _text = ekmsg.GetMessage("lbl field") + " {name} " + ekmsg.GetMessage("lbl equals")  + " {value} " + ekmsg.GetMessage("lbl forform")  + " {id}";
        private string _title = ekmsg.GetMessage("tcruletitle formdata");



        public override string Text
        {
            get
            {
                // Reassigned on every read, replacing the value set at construction, so the label
                // follows the language of the request in progress. The braces mark the name, value
                // and id slots that match the field keys.
                this._text = ekmsg.GetMessage("lbl field") + " {name} " + ekmsg.GetMessage("lbl equals")  + " {value} " + ekmsg.GetMessage("lbl forform")  + " {id}";
                return this._text;
            }
        }


        public override string Title
        {
            get
            {
                this._title = ekmsg.GetMessage("tcruletitle formdata");
                return this._title;
            }
        }

        /// <summary>
        /// Built once per instance: name and value as strings, and id as a number, matching the
        /// keys Evaluate reads.
        /// </summary>
        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    AddStringField("name", ekmsg.GetMessage("generic name"));
                    AddStringField("value", ekmsg.GetMessage("generic value"));
                    AddNumericField("id", ekmsg.GetMessage("generic id"));
                }
                return _fields;
            }
        }
        public override bool Evaluate(Rule rule)
        {
            bool isTrue = false;

            string strFormFieldName = string.Empty;
            string strValue = string.Empty;
            long formId = 0;

            // A form id that does not parse as a long skips the lookup, and the rule is false.
            if (long.TryParse(rule.Values["id"], out formId))
            {
                strFormFieldName = rule.Values["name"];
                strValue = rule.Values["value"];


                Jallavik.Cms.User.IUser iUser = Jallavik.Cms.ObjectFactory.GetUser();
                Jallavik.Cms.Modules.EkModule fm = new Jallavik.Cms.Modules.EkModule(iUser.RequestInformation);
                PageRequestData params1 = new PageRequestData();
                // Fetches data for this form and field name under the current request's user id;
                // the other string arguments are passed empty.
                Jallavik.Cms.FormSubmittedData[] formdata = fm.GetFormFieldDataById(formId, "", "", iUser.RequestInformation.UserId, "", strFormFieldName, ref params1, "");
                if ((formdata != null) && (formdata.Length != 0))
                {
                    if (formdata[0].DataItems.Length > 0)
                    {
                        // Only the first data item of the first result counts, and it is compared
                        // with case-sensitive string equality. Example: a stored Yes does not
                        // match a rule value of yes.
                        isTrue = (strValue == ((object)formdata[0].DataItems[0].DataValue).ToString()) ? true : false;
                    }
                }
            }

            return isTrue;

        }

    }
}
