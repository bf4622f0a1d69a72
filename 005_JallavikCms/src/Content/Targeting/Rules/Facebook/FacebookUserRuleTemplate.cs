/*
 * Targeting rules that test the signed-in Facebook user's profile: employment, marital status,
 * age, gender and likes. A shared generic base creates the operator field of type T, sets the
 * group, text and title, and caches the profile on the first read of CurrentUser. Each subclass
 * then builds its own field set on first read. In Evaluate, a subclass reads the rule's operator
 * and value entries and passes the profile value and the rule value to that operator. Most
 * comparisons first lowercase and trim both sides. Errors caught during evaluation are logged or
 * swallowed, and the rule then yields false.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.Common;
using Jallavik.Facebook.Graph.User;
using Jallavik.Facebook.Graph;


namespace Jallavik.Cms.Content.Targeting.Rules.Facebook
{
    using Utilities = Jallavik.Facebook.Graph.Utilities;
    /// <summary>
    /// Base for profile rules. T is the operator field type, created through its parameterless
    /// constructor and exposed as FieldOperator, so subclasses can both add it to their fields and
    /// call its Evaluate.
    /// </summary>
    public abstract class FacebookUserRuleTemplate<T> : RuleTemplate where T : EnumField, new()
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        /// <summary>
        /// The property type passed in goes to the base template and to FacebookPropertyType, and
        /// it also fills the text and title.
        /// </summary>
        public FacebookUserRuleTemplate(string facebookPropertyType)
            : base(facebookPropertyType)
        {
            T f = new T();
            // The field is named operator, which is the key every subclass's Evaluate reads from
            // rule.Values.
            f.Name = new LocalizableValue("operator", ekmsg.GetMessage("generic operator"));
            this.FieldOperator = f;
            this.FacebookPropertyType = facebookPropertyType;
            this._group = new LocalizableValue("usersFacebookProperties", "Facebook Info", "tcrulegroup usersfacebookproperties");
            // Doubled braces survive string.Format as literal {operator} and {value} placeholders,
            // while {0} takes the escaped property type.
            this._text = string.Format("Facebook user's {0} {{operator}} {{value}}", this.EscapeRuleText(this.FacebookPropertyType));
            this._title = string.Format("{0}", this.EscapeRuleText(this.FacebookPropertyType));
        }
        public string FacebookPropertyType { get; set; }
        public T FieldOperator { get; set; }
        private LocalizableValue _group;
        private string _text;
        private string _title;
        private FacebookUserInfo _fbUser;

        public override LocalizableValue Group
        {
            get
            {
                return this._group;
            }
            set
            {
                this._group = value;
            }
        }

        public override string Text
        {
            get
            {
                return this._text;
            }
        }
        public override string Title
        {
            get
            {
                return this._title;
            }
        }


        /// <summary>
        /// Loads the profile once per instance. When CurrentUserId is 0 or less, it returns null
        /// and leaves the cache empty. A null from GetUser is not cached either, so the lookup is
        /// tried again on the next read.
        /// </summary>
        protected FacebookUserInfo CurrentUser
        {
            get
            {
                if (this._fbUser == null && Utilities.CurrentUserId > 0)
                {
                    this._fbUser = FacebookUserManager.GetUser(Utilities.CurrentUserId);
                }
                return this._fbUser;
            }
        }

    }

    /// <summary>
    /// Rule to determine employment in Current Users profile
    /// </summary>
    [ExportRuleTemplate(Order = 2350)]
    public class FacebookUserEmploymentRuleTemplate : FacebookUserRuleTemplate<StringOperatorField>
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        /// <summary>
        /// A new message helper is built on each use from the request in progress, so each lookup
        /// follows that request's language.
        /// </summary>
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        /// <summary>
        /// Set once per type, when the type is first used.
        /// </summary>
        static string myval = ekmsg.GetMessage("lbl employment");
        private string _text = string.Concat(ekmsg.GetMessage("lbl facebook users"), " {{operator}} {{value}}");
        /// <summary>
        /// The parameterless constructor uses the type-wide localized employment label as the
        /// property type; the other overload takes the label from the caller.
        /// </summary>
        public FacebookUserEmploymentRuleTemplate()
            : base(myval)
        {
        }
        public FacebookUserEmploymentRuleTemplate(string userPropertyType) : base(userPropertyType) 
        {
            this._text = string.Format(ekmsg.GetMessage("lbl facebook users") + " {0} {{operator}} {{value}}", this.EscapeRuleText(this.FacebookPropertyType));
        
        }
        /// <summary>
        /// Rebuilt on every read, so the label follows the current request's language.
        /// String.Format turns the doubled braces into single {operator} and {value} placeholders
        /// after the escaped property type.
        /// </summary>
        public override string Text
        {
            get
            {
                return string.Format(ekmsg.GetMessage("lbl facebook users") + " {0} {{operator}} {{value}}", this.EscapeRuleText(this.FacebookPropertyType));
            }
        }
        public override bool Evaluate(Rule rule)
        {
            //Get the Targeting Rule Value
            string ruleValue = rule.Values["value"];
            try
            {
                //Do not proceed if we don't have a logged in facebook user
                if (Utilities.CurrentUserId > 0 && this.CurrentUser != null)
                {
                    // Matches if any employer name satisfies the selected operator against the
                    // rule value after trimming, lowercasing and removing double quotes.
                    string compare = rule.Values["operator"];
                    // One employer that satisfies the operator is enough. A null work list or
                    // employer throws inside the try, which ends in a logged false.
                    foreach (FacebookUserInfo.WorkInfo w in this.CurrentUser.work)
                    {
                        // Example: an employer name of ' North "Star" ' becomes north star, and so
                        // does a rule value of NORTH STAR, so an equality test on the two matches.
                        if (this.FieldOperator.Evaluate(w.employer.name.Trim().ToLower().Replace("\"", ""), compare, ruleValue.Trim().ToLower().Replace("\"", "")))
                        {
                            return true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The error is logged and the method falls through to false.
                Jallavik.Cms.Instrumentation.Log.WriteError(ex);
            }
            return false;
        }


        Dictionary<string, Field> _fields;
        /// <summary>
        /// Built once per instance on first read, after which the same dictionary is returned. The
        /// operator field is added before the free-text value field.
        /// </summary>
        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    this.AddField(this.FieldOperator);
                    //Add the "string" value to the rule field
                    this.AddStringField("value", ekmsg.GetMessage("generic value"));
                }
                return this._fields;
            }
        }
    }


    /// <summary>
    ///Rule to determine marital status of current members profile
    /// </summary>
    [ExportRuleTemplate(Order = 2320)]
    public class FacebookUserMaritalStatusRuleTemplate : FacebookUserRuleTemplate<StringOperatorField>
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        /// <summary>
        /// Read once per type, so this label is in the language of the request that first used the
        /// type.
        /// </summary>
        static string myval = ekmsg.GetMessage("generic marital status");
        private string _text = string.Concat(ekmsg.GetMessage("lbl facebook users"), " {{operator}} {{value}}");
        public FacebookUserMaritalStatusRuleTemplate()
            : base(myval)
        {
        }
        public FacebookUserMaritalStatusRuleTemplate(string userPropertyType) : base(userPropertyType) 
        {
            this._text = string.Format(ekmsg.GetMessage("lbl facebook users") + " {0} {{operator}} {{value}}", this.EscapeRuleText(this.FacebookPropertyType));
        }
        /// <summary>
        /// Same shape as the employment text: rebuilt on each read, with the escaped property type
        /// in slot {0}.
        /// </summary>
        public override string Text
        {
            get
            {
                return string.Format(ekmsg.GetMessage("lbl facebook users") + " {0} {{operator}} {{value}}", this.EscapeRuleText(this.FacebookPropertyType));
            }
        }
        public override bool Evaluate(Rule rule)
        {
            //Get the Targeting Rule Value
            string ruleValue = rule.Values["value"];

            
           //Do not proceed if we don't have a logged in facebook user
            if (Utilities.CurrentUserId > 0 && this.CurrentUser != null && !string.IsNullOrEmpty(this.CurrentUser.relationship_status))
            {
                try
                {
                    // Case-insensitive, trimmed comparison with the rule value using the selected
                    // operator.
                    string compare = rule.Values["operator"];
                    // Example: a profile status of 'Married ' and a rule value of married both
                    // become married before the operator sees them.
                    if (this.FieldOperator.Evaluate(this.CurrentUser.relationship_status.ToLower().Trim(), compare, ruleValue.ToLower().Trim()))
                    {                   
                            return true;
                    }
                }
                catch (Exception ex)
                {
                    // Errors inside the comparison are logged, and the method then returns false
                    // below.
                    Jallavik.Cms.Instrumentation.Log.WriteError(ex);
                }
            }

            return false;
        }


        Dictionary<string, Field> _fields;
        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    _fields = new Dictionary<string, Field>();
                    this.AddField(this.FieldOperator);
                    // The value field is an enum of four options. Their keys are fixed English
                    // words and their labels come from localized messages. It is stored under the
                    // key value that Evaluate reads, and because Evaluate lowercases both sides,
                    // capitals in a key do not affect matching.
                    EnumField enumFootball = new EnumField(new LocalizableValue("Marital Status", ekmsg.GetMessage("generic marital status")));
                    enumFootball.Options.Add(new LocalizableValue("Single", ekmsg.GetMessage("generic single")));
                    enumFootball.Options.Add(new LocalizableValue("Married", ekmsg.GetMessage("generic married")));
                    enumFootball.Options.Add(new LocalizableValue("Divorced", ekmsg.GetMessage("generic divorced")));
                    enumFootball.Options.Add(new LocalizableValue("Widowed", ekmsg.GetMessage("generic widowed")));
                    _fields.Add("value", enumFootball);


                }
                return this._fields;
            }
        }
    }

    /// <summary>
    /// Rule to determine age of current facebook user
    /// </summary>
    [ExportRuleTemplate(Order = 2300)]
    public class FacebookUserAgeRuleTemplate : FacebookUserRuleTemplate<NumericOperatorField>
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        static string myval = ekmsg.GetMessage("lbl age");
        private string _text = ekmsg.GetMessage("lbl facebook users")  + " {{operator}} {{value}}";
        public FacebookUserAgeRuleTemplate()
            : base(myval)
        {
        }
        public FacebookUserAgeRuleTemplate(string userPropertyType) : base(userPropertyType) 
        {
            this._text = string.Format(ekmsg.GetMessage("lbl facebook users")  + " {0} {{operator}} {{value}}", this.EscapeRuleText(this.FacebookPropertyType));
        }
        public override string Text
        {
            get
            {
                return string.Format(ekmsg.GetMessage("lbl facebook users")  + " {0} {{operator}} {{value}}", this.EscapeRuleText(this.FacebookPropertyType));
            }
        }
        public override bool Evaluate(Rule rule)
        {
            //holds the parsed rule operator value...
            int ruleValueInt = 0;

            //Get the Targeting Rule Value
            string strRuleValue = rule.Values["value"];
            // A value that does not parse leaves ruleValueInt at 0, which the check below treats
            // as empty, so the rule returns false. Zero and negative values also return false.
            Int32.TryParse(strRuleValue, out ruleValueInt);

            //Figure out the operator  
            string compare = rule.Values["operator"];

            //If the rule value is empty, don't bother...
            if ((ruleValueInt > 0) && (this.CurrentUser !=null))
            {
                try
                {
                    //Calculate the users age and set that int variable...
                    int usersAge = 0;
                    // A birthday of DateTime.MinValue counts as unknown: usersAge stays 0 and is
                    // still passed to the operator. The current date is taken in UTC, not local
                    // time.
                    if (this.CurrentUser.birthday != DateTime.MinValue)
                    {
                        // The year difference, less one if this year's birthday has not yet come.
                        DateTime today = DateTime.UtcNow.Date;
                        usersAge = today.Year - this.CurrentUser.birthday.Year;
                        // Example: for a birthday thirty years ago next week, the year difference
                        // is 30. Today minus 30 years is still before the birthday, so the age
                        // drops to 29.
                        if (this.CurrentUser.birthday.Date > today.AddYears(-usersAge))
                        {
                            usersAge--;
                        }
                    }
                
                    return this.FieldOperator.Evaluate(usersAge, compare, ruleValueInt); 
                }
                catch {}
            }
            return false;
        }

        Dictionary<string, Field> _fields;
        /// <summary>
        /// Built once per instance: the operator first, then a numeric value field labelled with
        /// the age message.
        /// </summary>
        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    _fields = new Dictionary<string, Field>();
                    this.AddField(this.FieldOperator);
                    this.AddNumericField("value",ekmsg.GetMessage("lbl age"));
                }
                return this._fields;
            }
        }
    }

    /// <summary>
    /// FacebookUserGenderRuleTemplate - Rule to determine gender of current users profile
    /// </summary>
    [ExportRuleTemplate(Order = 2310)]
    public class FacebookUserGenderRuleTemplate : FacebookUserRuleTemplate<StringOperatorField>
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        static string myval = ekmsg.GetMessage("generic gender");
        private string _text = string.Concat(ekmsg.GetMessage("lbl facebook users") , " {{operator}} {{value}}");
        public FacebookUserGenderRuleTemplate()
            : base(myval)
        {
        }
        public FacebookUserGenderRuleTemplate(string userPropertyType) : base(userPropertyType) 
        {
            this._text = string.Format(ekmsg.GetMessage("lbl facebook users")  + " {0} {{operator}} {{value}}", this.EscapeRuleText(this.FacebookPropertyType));
        }
        public override string Text
        {
            get
            {
                return string.Format(ekmsg.GetMessage("lbl facebook users") + " {0} {{operator}} {{value}}", this.EscapeRuleText(this.FacebookPropertyType));
            }
        }
        public override bool Evaluate(Rule rule)
        {
            //Figure out the operator     
            string compare = rule.Values["operator"];

            //Get the Targeting Rule Value
            string ruleValue = rule.Values["value"];

            //Do not proceed if no user is logged in
            if (Utilities.CurrentUserId > 0)
            {
                // The finally block writes the end-of-method log entry whenever this block is
                // entered, including after the return inside it.
                try
                {
                    if (CurrentUser !=null)
                    {
                        // A null gender in the profile throws here and is caught below. Example: a
                        // profile gender of ' Female' and a rule value of FEMALE both become
                        // female before the comparison.
                        return this.FieldOperator.Evaluate(this.CurrentUser.gender.Trim().ToLower(), compare, ruleValue.Trim().ToLower());
                    }
                }
                catch (Exception ex)
                {
                    // Unlike the other templates here, errors are written at info level with the
                    // full exception text.
                    Jallavik.Cms.Instrumentation.Log.WriteInfo("Error occurred retrieving Facebook User Info:\r\n" + ex.ToString());
                }
                finally { Jallavik.Cms.Instrumentation.Log.WriteEndMethod(); }
            }
            return false;
        }

        Dictionary<string, Field> _fields;
        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    _fields = new Dictionary<string, Field>();
                    this.AddField(this.FieldOperator);
                    // Two options keyed Female and Male with localized labels. Evaluate lowercases
                    // both sides, so the key's capitals do not affect matching.
                    EnumField enumFootball = new EnumField(new LocalizableValue("Gender", ekmsg.GetMessage("generic gender")));

                    enumFootball.Options.Add(new LocalizableValue("Female", ekmsg.GetMessage("generic female")));
                    enumFootball.Options.Add(new LocalizableValue("Male", ekmsg.GetMessage("generic male")));

                    _fields.Add("value", enumFootball);
                }
                return this._fields;
            }
        }
    }

    /// <summary>
    /// FacebookUserLikesRuleTemplate - Rule to determine what current users profile likes
    /// </summary>
    [ExportRuleTemplate(Order = 2340)]
    public class FacebookUserLikesRuleTemplate : FacebookUserRuleTemplate<StringOperatorField>
    {
        private static EkRequestInformation _reqInfo { get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); } }
        private static EkMessageHelper ekmsg { get { return new EkMessageHelper(_reqInfo); } }
        static string myval = ekmsg.GetMessage("lbl likes");
        /// <summary>
        /// This text is not run through string.Format, so its single-brace placeholders stay as
        /// written. {category} names the extra field built below.
        /// </summary>
        private string _text = ekmsg.GetMessage("lbl facebookuser likes")  + " {category} {operator} {value}";
        public FacebookUserLikesRuleTemplate()
            : base(myval)
        {
        }
        /// <summary>
        /// Both constructors end with the same text, because this class's _text is set only by its
        /// field initializer.
        /// </summary>
        public FacebookUserLikesRuleTemplate(string userPropertyType) : base(userPropertyType){}

        public override string Text
        {
            get
            {
                return this._text;
            }
        }

        public override bool Evaluate(Rule rule)
        {
            //Get the Targeting Rule Value
            string ruleValue = rule.Values["value"];
            // The value, category and operator entries are read before the try block, so a failure
            // reading them is not caught here.
            string category = rule.Values["category"];
            //Figure out the operator     
            string compare = rule.Values["operator"];

            try
            {
                //Do not proceed if we don't have a logged in facebook user
                if (Utilities.CurrentUserId > 0 && this.CurrentUser != null)
                {
                    //Load List of User Likes
                    List<FacebookUserLikeInfo> CurrentUserInfoLikes = new List<FacebookUserLikeInfo>();

                    // Movies and books have their own lookups. Any other lowercased category,
                    // including any, loads the user's general likes.
                    switch (category.ToLower())
                    {
                            case "movies":
                            CurrentUserInfoLikes = FacebookUserManager.GetUserMovieLikes(this.CurrentUser.id);
                            break;
                            case "books":
                            CurrentUserInfoLikes = FacebookUserManager.GetUserBookLikes(this.CurrentUser.id);
                            break;
                            default:
                            CurrentUserInfoLikes = FacebookUserManager.GetUserLikes(this.CurrentUser.id);
                            break;
                    }
                    
                    // An empty list skips the loop and yields false.
                    if (CurrentUserInfoLikes.Count > 0)
                    {
                        //Loop through all targeting config Like options
                        foreach (FacebookUserLikeInfo like in CurrentUserInfoLikes)
                        {
                            // The value any is compared with exact case and keeps every like.
                            // Otherwise, a like is kept when its category contains the rule
                            // category, ignoring case. Example: a rule category of music keeps a
                            // like whose category is Musician/Band, since musician/band contains
                            // music.
                            if ((category == "any") || (like.category.ToLower().Contains(category.ToLower())))
                            {
                                // Name and rule value are lowercased, trimmed and stripped of
                                // double quotes before comparing, and the first match returns
                                // true.
                                if (this.FieldOperator.Evaluate(like.name.ToLower().Trim().Replace("\"", ""), compare, ruleValue.ToLower().Trim().Replace("\"", "")))
                                {
                                    return true;
                                }
                            } 
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Jallavik.Cms.Instrumentation.Log.WriteError(ex);
                return false;
            }

            return false;
        }


        Dictionary<string, Field> _fields;
        public override Dictionary<string, Field> Fields
        {
            get
            {
                if (this._fields == null)
                {
                    this._fields = new Dictionary<string, Field>();
                    // The category enum is added first, then the operator, then the value. Its
                    // options come from LoadCategoryFields.
                    List<LocalizableValue> categoryTargetList = this.LoadCategoryFields();
                    this._fields.Add("category", new EnumField(new LocalizableValue("category", ekmsg.GetMessage("generic category")), categoryTargetList));

                    this.AddField(this.FieldOperator);
                    this.AddStringField("value",ekmsg.GetMessage("generic value"));
                }
                return this._fields;
            }
        }

        /// <summary>
        /// Builds the category options: a fixed any entry first, then each category from the
        /// category manager as code and name, asking for up to 1000 records per page.
        /// </summary>
        private List<LocalizableValue> LoadCategoryFields()
        {
            List<LocalizableValue> categoryTargetList = new List<LocalizableValue>();
            categoryTargetList.Add(new LocalizableValue("any", "Any"));
            Jallavik.Cms.Content.Targeting.IFacebookCategory categoryManager = Jallavik.Cms.ObjectFactory.GetFacebookCategory();

            Criteria<Jallavik.Cms.Content.Targeting.FacebookCategoryProperty> criteria = new Criteria<Jallavik.Cms.Content.Targeting.FacebookCategoryProperty>();
            criteria.PagingInfo.RecordsPerPage = 1000;
            categoryManager.GetList(criteria).ForEach(cat => categoryTargetList.Add(new LocalizableValue(cat.Code, cat.Name)));

            return categoryTargetList;
        }
    }

}
