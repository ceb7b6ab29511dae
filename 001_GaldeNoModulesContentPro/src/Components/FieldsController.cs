/*
 * Reads and writes ContentPro_Field rows through DAL2, opening one data context per method. Plain
 * lookups such as GetFields and GetFieldByFSet return rows as stored. Other lookups then fill the
 * unstored TypeName through FieldTypeController, with one query per field. GetFieldsSetArt pairs a
 * set's fields with values taken by position from an article's ContentXML via getxml.
 */
using DotNetNuke.Data;
using System.Collections.Generic;
using System.Xml;

namespace galdeno.Modules.ContentPro.Components
{
    public class FieldsController
    {

        #region Methods

        public void CreateField(Field t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Field>();
                rep.Insert(t);
            }
        }

        public void DeleteFields(int FieldID)
        {
            Field t = GetFieldsd(FieldID);
            DeleteField(t);
        }

        public void DeleteField(Field t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Field>();
                rep.Delete(t);
            }
        }

        /// <summary>
        /// Returns a set's fields ordered by Sort, each with TypeName filled. GetFieldsTypeArt does
        /// the same without the ordering.
        /// </summary>
        public IEnumerable<Field> GetFieldsTypeArtOrder(int FieldSetID)
        {
            FieldTypeController FTCont = new FieldTypeController();
            IEnumerable<Field> Ft;
            using (IDataContext ctx = DataContext.Instance())
            {

                Ft = ctx.GetRepository<Field>().Find("WHERE FieldSetID = @0 ORDER BY Sort", FieldSetID);



            }

            foreach (Field f in Ft)
            {
                f.TypeName = FTCont.GetTypesArt(f.TypeID).TypeName;
            }
            return Ft;
        }

        public IEnumerable<Field> GetFieldsTypeArt(int FieldSetID)
        {
            FieldTypeController FTCont = new FieldTypeController();
            IEnumerable<Field> Ft;
            using (IDataContext ctx = DataContext.Instance())
            {

                Ft = ctx.GetRepository<Field>().Find("WHERE FieldSetID = @0", FieldSetID);



            }

            foreach (Field f in Ft)
            {
                f.TypeName = FTCont.GetTypesArt(f.TypeID).TypeName;
            }
            return Ft;
        }

        /// <summary>
        /// Returns fields with this FieldID, so zero or one, with TypeName filled.
        /// </summary>
        public IEnumerable<Field> GetFieldsTypeID(int FieldID)
        {
            FieldTypeController FTCont = new FieldTypeController();
            IEnumerable<Field> Ft;
            using (IDataContext ctx = DataContext.Instance())
            {

                Ft = ctx.GetRepository<Field>().Find("WHERE FieldID = @0", FieldID);



            }

            foreach (Field f in Ft)
            {
                f.TypeName = FTCont.GetTypesArt(f.TypeID).TypeName;
            }
            return Ft;
        }

        /// <summary>
        /// Returns a set's fields in Sort order without TypeName. FieldSetController takes the
        /// first of these as a set's FieldName.
        /// </summary>
        public IEnumerable<Field> GetFields(int FieldSetID)
        {


            IEnumerable<Field> Ft;
            FieldTypeController FTCont = new FieldTypeController();
            using (IDataContext ctx = DataContext.Instance())
            {

                Ft = ctx.GetRepository<Field>().Find("WHERE FieldSetID = @0 ORDER BY Sort", FieldSetID);



            }
            return Ft;
        }
        /// <summary>
        /// Number of fields in a set, or 0 for an unknown set. FeatureController uses it to size an
        /// array for each article.
        /// </summary>
        public int Count(int FieldSetID)
        {
            int i;
            using (IDataContext ctx = DataContext.Instance())
            {
                i = ((IList<Field>)ctx.GetRepository<Field>().Find("WHERE FieldSetID = @0", FieldSetID)).Count;
            }
            return i;
        }

        /// <summary>
        /// Same result as GetFieldsTypeID, but without TypeName.
        /// </summary>
        public IEnumerable<Field> GetFieldsDel(int FieldID)
        {


            IEnumerable<Field> Ft;
            FieldTypeController FTCont = new FieldTypeController();
            using (IDataContext ctx = DataContext.Instance())
            {

                Ft = ctx.GetRepository<Field>().Find("WHERE FieldID = @0", FieldID);



            }
            return Ft;
        }


        /// <summary>
        /// The counter i runs across all fields and all articles, so the k-th field receives the
        /// k-th Field element. Fields come in the order the rows return, since there is no ORDER
        /// BY. Example: one article and three fields give indexes 0, 1 and 2. With two articles,
        /// the first field gets index 0 and is then overwritten with index 1, and the next field
        /// gets 2 and then 3. Each field keeps the last article's CreatedDT.
        /// </summary>
        public IEnumerable<Field> GetFieldsSetArt(int FieldSetID, int ArtID)
        {
            FieldSetController FSCont = new FieldSetController();
            ContentController ACont = new ContentController();

            var i = 0;

            IEnumerable<Field> Ft;
            using (IDataContext ctx = DataContext.Instance())
            {

                Ft = ctx.GetRepository<Field>().Find("WHERE FieldSetID = @0", FieldSetID);





            }

            foreach (Field f in Ft)
            {

                foreach (ContentData C in ACont.GetArticlesName(ArtID))
                {
                    f.CreatedDT = C.CreatedDT;
                    f.ContentXML = getxml(C.ContentXML, i);
                    i = i + 1;
                }




            }

            return Ft;
        }


        /// <summary>
        /// Returns the inner text of the i-th &lt;Field&gt; element, counted from 0. Malformed XML
        /// makes LoadXml throw. A document with no i-th element gives "".
        /// </summary>
        public string getxml(string ContentXML, int i)
        {
            string val = "";
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(ContentXML);
            XmlNodeList nodeLst = doc.GetElementsByTagName("Field");
            // The loop reads the same i-th node on every pass, so the result is just that node's
            // inner text. A negative i passes this check, Item then returns null, and reading
            // InnerText throws.
            if (nodeLst != null && i < nodeLst.Count)
            {
                foreach (XmlNode ft in nodeLst)
                {

                    val = nodeLst.Item(i).InnerText;
                }
            }
            return val;
        }

        public IEnumerable<Field> GetFields()
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                IEnumerable<Field> Ft = ctx.GetRepository<Field>()
                                                .Get();
                return Ft;

            }
        }

        /// <summary>
        /// Finds fields with this name in all sets and keeps the last one whose FieldSetID matches.
        /// It never returns null: with no match it returns a new Field whose FieldID is 0.
        /// </summary>
        public Field GetFieldByName(string FieldName, int FieldSet)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                Field f = new Field();

                IEnumerable<Field> Ft = ctx.GetRepository<Field>().Find("WHERE FieldName = @0", FieldName);
                foreach (Field type in Ft)
                {
                    if (type.FieldSetID == FieldSet)
                    {
                        f = type;
                    }

                }

                return f;
            }
        }

        /// <summary>
        /// Returns all fields of the set in database order, without TypeName.
        /// </summary>
        public IEnumerable<Field> GetFieldByFSet(int FieldSet)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                return ctx.GetRepository<Field>().Find("WHERE FieldSetID = @0", FieldSet);

            }
        }



        public Field GetFieldsd(int FieldID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {

                Field Ft = ctx.GetRepository<Field>()
                                .GetById(FieldID);
                return Ft;

            }
        }

        /// <summary>
        /// Saves the field's mapped columns by FieldID; IgnoreColumn properties are not written.
        /// </summary>
        public void UpdateFields(Field t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var rep = ctx.GetRepository<Field>();
                rep.Update(t);
            }
        }
        #endregion


    }
}
