/*
 * Reads and writes ContentPro_Templates rows through DAL2, opening one data context per method.
 * Lookups select by ID, name, template type or field set. GetTemplateFSet and GetTemplateFSetName
 * also fill each template's FieldSetName, with one FieldSetController lookup per template and no
 * filter on set type.
 */
using System.Collections.Generic;
using System.Linq;
using DotNetNuke.Data;

namespace galdeno.Modules.ContentPro.Components
{
    public class TemplatesController
    {

        #region Methods

        public void CreateTemplate(Templates t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Templates>();
                rep.Insert(t);
            }
        }

        /// <summary>
        /// Loads the template by primary key, then deletes it through the overload below.
        /// </summary>
        public void DeleteTemplate(int TemplateID)
        {
            Templates t = GetTemplate(TemplateID);
            DeleteTemplate(t);
        }

        public void DeleteTemplate(Templates t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Templates>();
                rep.Delete(t);
            }
        }

        /// <summary>
        /// Returns null when no template has this name and throws when two share it, because it
        /// uses SingleOrDefault. GetTemplatesName returns all matches instead.
        /// </summary>
        public Templates GetTemplateName(string TemplateName)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                Templates ap = ctx.GetRepository<Templates>()
                                    .Find("WHERE TemplateName = @0", TemplateName)
                                    .SingleOrDefault();
                return ap;

            }
        }

        /// <summary>
        /// Primary-key lookup; GetTemplated below does the same.
        /// </summary>
        public Templates GetTemplate(int TemplateID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                Templates ap = ctx.GetRepository<Templates>()
                            .GetById(TemplateID);
                return ap;

            }
        }

        /// <summary>
        /// Primary-key match returned as a sequence of zero or one template.
        /// </summary>
        public IEnumerable<Templates> GetTemplates(int TemplateID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<Templates> ap = ctx.GetRepository<Templates>()
                                                .Find("WHERE TemplateID = @0", TemplateID);
                return ap;

            }
        }

        public IEnumerable<Templates> GetTemplatesName(string TemplateName)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<Templates> ap = ctx.GetRepository<Templates>()
                                                .Find("WHERE TemplateName = @0", TemplateName);
                return ap;

            }
        }

        /// <summary>
        /// Returns the same single template by ID as GetTemplate, through a WHERE query instead of
        /// GetById.
        /// </summary>
        public Templates GetTemplatesTempDetails(int TempDetails)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                Templates ap = ctx.GetRepository<Templates>()
                                .Find("WHERE TemplateID = @0", TempDetails)
                                .SingleOrDefault();
                return ap;

            }
        }

        /// <summary>
        /// Returns all templates, each with FieldSetName looked up through GetFieldSetd, which does
        /// not filter on set type.
        /// </summary>
        public IEnumerable<Templates> GetTemplateFSet()
        {
            FieldSetController FSCon = new FieldSetController();

            IEnumerable<Templates> t;
            using (IDataContext ctx = DataContext.Instance())
            {

                t = ctx.GetRepository<Templates>().Get();





            }

            foreach (Templates c in t)
            {
                c.FieldSetName = FSCon.GetFieldSetd(c.FieldSetID).FieldSetName;
            }

            return t;
        }

        /// <summary>
        /// Returns every template of one type across all field sets.
        /// </summary>
        public IEnumerable<Templates> GetTemplateView(int TemplateTypeID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<Templates> t = ctx.GetRepository<Templates>().Find("WHERE TemplateTypeID = @0", TemplateTypeID);
                return t;

            }
        }

        /// <summary>
        /// Same filter as GetTemplateViewNo, but the arguments come as field set first, then type.
        /// Swapping them queries the wrong rows with no error.
        /// </summary>
        public IEnumerable<Templates> GetTemplatesByIdAndTemplateType(int FieldSetId, int TemplateTypeID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<Templates> t = ctx.GetRepository<Templates>()
                                                .Find("WHERE FieldSetID = @0 and TemplateTypeID = @1", FieldSetId, TemplateTypeID);
                return t;

            }
        }

        /// <summary>
        /// Returns the set's templates of exactly this type. GetTemplateViewYes returns the set's
        /// templates of every other type.
        /// </summary>
        public IEnumerable<Templates> GetTemplateViewNo(int TemplateTypeID, int FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<Templates> t = ctx.GetRepository<Templates>()
                                                .Find("WHERE TemplateTypeID = @0 AND FieldSetID= @1",
                                                        TemplateTypeID, FieldSetID);
                return t;

            }
        }

        /// <summary>
        /// Returns the set's templates of any type except the given one.
        /// </summary>
        public IEnumerable<Templates> GetTemplateViewYes(int TemplateTypeID, int FieldSetID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<Templates> t = ctx.GetRepository<Templates>()
                                            .Find("WHERE TemplateTypeID != @0 AND FieldSetID= @1",
                                                    TemplateTypeID, FieldSetID);
                return t;

            }
        }

        public Templates GetTemplated(int TemplateID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                Templates t = ctx.GetRepository<Templates>().GetById(TemplateID);
                return t;

            }
        }

        /// <summary>
        /// With JustList true, only templates of type 1 are returned; otherwise all of the set's
        /// templates are returned. In both cases FieldSetName is filled from the set.
        /// </summary>
        public IEnumerable<Templates> GetTemplateFSetName(int FieldSetID, bool JustList)
        {
            FieldSetController FSCon = new FieldSetController();

            IEnumerable<Templates> t;
            using (IDataContext ctx = DataContext.Instance())
            {
                if (JustList)
                {
                    t = ctx.GetRepository<Templates>().Find("WHERE FieldSetID = @0 AND TemplateTypeID = 1", FieldSetID);
                }
                else
                {

                    t = ctx.GetRepository<Templates>().Find("WHERE FieldSetID = @0", FieldSetID);
                }

            }

            foreach (Templates c in t)
            {
                c.FieldSetName = FSCon.GetFieldSetd(c.FieldSetID).FieldSetName;
            }

            return t;
        }

        /// <summary>
        /// Saves the template's mapped columns by TemplateID; StringID and FieldSetName are not
        /// written.
        /// </summary>
        public void UpdateTemplate(Templates t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Templates>();
                rep.Update(t);
            }
        }


        #endregion



    }
}
