/*
 * Reads source data for importing content from other article and blog modules: categories, tags,
 * posts, pages, custom fields and values, images, files, comments and their link rows, from the
 * tables mapped by the Ventrian_, DNNArticle_, LiveBlog_ and SunBlog_ entity types. Every method
 * opens its own data context, runs one repository Find and disposes the context; none of them
 * writes. Single-row lookups end in FirstOrDefault and give null when nothing matches, while the
 * ...ByID methods return a sequence the caller must unwrap. DNNArticle_ and LiveBlog_ posts are
 * read per ModuleID, SunBlog_ posts per BlogID.
 */
using DotNetNuke.Data;
using DotNetNuke.Data.PetaPoco;
using PetaPoco;
using System.Collections.Generic;
using System.Linq;

namespace galdeno.Modules.ContentPro.Components
{
    public class ImportController
    {
        public IEnumerable<Ventrian_Category> GetVentrianCategories()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venCategories = ctx.GetRepository<Ventrian_Category>();
                return venCategories.Find("");

            }
        }
        /// <summary>
        /// Category rows of one DNNArticle module instance; ModuleID is the only filter, so each
        /// module instance is read on its own.
        /// </summary>
        public IEnumerable<DNNArticle_Category> GetDNNArticleCategories(int mod)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaCategories = ctx.GetRepository<DNNArticle_Category>();
                return dnaCategories.Find("WHERE ModuleID = @0",mod);
            }
        }
        /// <summary>
        /// Same module scoping as the categories above, applied to the tag table.
        /// </summary>
        public IEnumerable<DNNArticle_Tag> GetDNNArticleTags(int mod)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaTags = ctx.GetRepository<DNNArticle_Tag>();
                return dnaTags.Find("WHERE ModuleID = @0", mod);
            }
        }
        public IEnumerable<LiveBlog_Category> GetLiveBlogCategories()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var LBCategories = ctx.GetRepository<LiveBlog_Category>();
                return LBCategories.Find("");
           
            }
        }
        public IEnumerable<SunBlog_Category> GetSunBlogCategories()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var SBCategories = ctx.GetRepository<SunBlog_Category>();
                return SBCategories.Find("");

            }
        }
        public IEnumerable<Ventrian_Tag> GetVentrianTags()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venTags = ctx.GetRepository<Ventrian_Tag>();
                return venTags.Find("");

            }
        }
        public IEnumerable<SunBlog_Tag> GetSunBlogTags()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var sbTags = ctx.GetRepository<SunBlog_Tag>();
                return sbTags.Find("");

            }
        }
        /// <summary>
        /// Resolves a category's parent by its CategoryID. A ParentID that matches no row gives
        /// null, so callers must check the result before reading its fields.
        /// </summary>
        public Ventrian_Category GetVentrianCatParent(int ParentID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venCategory = ctx.GetRepository<Ventrian_Category>();
                return venCategory.Find("WHERE CategoryID = @0", ParentID).FirstOrDefault();

            }
        }
        /// <summary>
        /// The DNNArticle_ category table is keyed by ItemID rather than CategoryID, so the parent
        /// lookup matches ItemID. The result is null when no row has that id.
        /// </summary>
        public DNNArticle_Category GetDNNArticlesCatParent(int ParentID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaCategory = ctx.GetRepository<DNNArticle_Category>();
                return dnaCategory.Find("WHERE ItemID = @0", ParentID).FirstOrDefault();

            }
        }
        /// <summary>
        /// Same parent lookup for SunBlog_ categories by CategoryID, with null when nothing
        /// matches.
        /// </summary>
        public SunBlog_Category GetSunBlogCatParent(int ParentID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var SBCategory = ctx.GetRepository<SunBlog_Category>();
                return SBCategory.Find("WHERE CategoryID = @0", ParentID).FirstOrDefault();

            }
        }
        /// <summary>
        /// Same parent lookup for LiveBlog_ categories by CategoryID, with null when nothing
        /// matches.
        /// </summary>
        public LiveBlog_Category GetLiveBlogCatParent(int ParentID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var LBCategory = ctx.GetRepository<LiveBlog_Category>();
                return LBCategory.Find("WHERE CategoryID = @0", ParentID).FirstOrDefault();
               
            }
        }
        public IEnumerable<LiveBlog_Setting> GetLiveBlogBlogs()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var LBSetting = ctx.GetRepository<LiveBlog_Setting>();
                return LBSetting.Find("");
               
            }
        }
        public IEnumerable<SunBlog_Setting> GetSunBlogBlogs()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var SBSetting = ctx.GetRepository<SunBlog_Setting>();
                return SBSetting.Find("");

            }
        }
        public IEnumerable<Ventrian_CustomField> GetVentrianCustomFields()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venExtraField = ctx.GetRepository<Ventrian_CustomField>();
                return venExtraField.Find("");

            }
        }
        /// <summary>
        /// Yields at most one value per article and custom field: FirstOrDefault keeps the first
        /// match and gives null when the pair has no row. The article id is matched against the
        /// DNNArticleID column.
        /// </summary>
        public DNNArticle_CustomValue GetDNNArticleCustomValues(int ArticleID, int ExtraFieldID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaExtraFields = ctx.GetRepository<DNNArticle_CustomValue>();
                return dnaExtraFields.Find("WHERE DNNArticleID = @0 AND ExtraFieldID = @1", ArticleID, ExtraFieldID).FirstOrDefault();

            }
        }
        /// <summary>
        /// Custom field definitions of one DNNArticle module instance, filtered by ModuleID.
        /// </summary>
        public IEnumerable<DNNArticle_CustomField> GetDNNArticleCustomFields(int mod)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaExtraField = ctx.GetRepository<DNNArticle_CustomField>();
                return dnaExtraField.Find("WHERE ModuleID = @0",mod);
            }
        }
        /// <summary>
        /// ModuleID is filtered in SQL even though DNNArticle_Post maps no ModuleID property, so
        /// that column only narrows the query and is not loaded onto the objects.
        /// </summary>
        public IEnumerable<DNNArticle_Post> GetDNNArticlePosts(int mod)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaPosts = ctx.GetRepository<DNNArticle_Post>();
                return dnaPosts.Find("WHERE ModuleID = @0",mod);
            }
        }
        public IEnumerable<Ventrian_CustomValue> GetVentrianCustomValues()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venExtraValue = ctx.GetRepository<Ventrian_CustomValue>();
                return venExtraValue.Find("");
             
            }
        }
        public IEnumerable<Ventrian_Post> GetVentrianPosts()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venPosts = ctx.GetRepository<Ventrian_Post>();
                return venPosts.Find("");

            }
        }
        public IEnumerable<Ventrian_Page> GetVentrianPages()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venPosts = ctx.GetRepository<Ventrian_Page>();
                return venPosts.Find("");

            }
        }
        /// <summary>
        /// IsDeleted=0 leaves out posts marked deleted, so only the module's live posts come back.
        /// None of the other post queries here has such a filter.
        /// </summary>
        public IEnumerable<LiveBlog_Post> GetLiveBlogPosts(int ModuleID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var lbPosts = ctx.GetRepository<LiveBlog_Post>();
                return lbPosts.Find("WHERE ModuleID=@0 AND IsDeleted=0",ModuleID);
                
            }
        }
        /// <summary>
        /// SunBlog_ posts are scoped per blog, not per module, so reading several blogs takes one
        /// call per blog id.
        /// </summary>
        public IEnumerable<SunBlog_Post> GetSunBlogPosts(int BlogID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var sbPosts = ctx.GetRepository<SunBlog_Post>();
                return sbPosts.Find("WHERE BlogID=@0",BlogID);

            }
        }
        /// <summary>
        /// Pages of one article; with no ORDER BY, page order is whatever the database returns.
        /// </summary>
        public IEnumerable<Ventrian_Page> GetVentrianPagesByArticle(int ArticleID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venPages = ctx.GetRepository<Ventrian_Page>();
                return venPages.Find("WHERE ArticleID = @0", ArticleID);

            }
        }
        /// <summary>
        /// All custom value rows of one article, across every custom field it has values for.
        /// </summary>
        public IEnumerable<Ventrian_CustomValue> GetVentrianCustomValuesByArticle(int ArticleID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venExtraValues = ctx.GetRepository<Ventrian_CustomValue>();
                return venExtraValues.Find("WHERE ArticleID = @0", ArticleID);

            }
        }
        /// <summary>
        /// Gets the value for one article and field pair. FirstOrDefault gives null when the
        /// article has no row for that field and keeps only the first row if there are several.
        /// </summary>
        public Ventrian_CustomValue GetVentrianCustomValueByArticleAndCustomField(int ArticleID, int CustomField)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venExtraValues = ctx.GetRepository<Ventrian_CustomValue>();
                return venExtraValues.Find("WHERE ArticleID = @0 AND CustomFieldID = @1", ArticleID, CustomField).FirstOrDefault();

            }
        }
        /// <summary>
        /// Images, like the files below, are read per article, so the caller needs the article ids
        /// first.
        /// </summary>
        public IEnumerable<Ventrian_Image> GetVentrianImages(int ArticleID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venImages = ctx.GetRepository<Ventrian_Image>();
                return venImages.Find("WHERE ArticleID = @0", ArticleID);

            }
        }
        public IEnumerable<Ventrian_File> GetVentrianFiles(int ArticleID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venFiles = ctx.GetRepository<Ventrian_File>();
                return venFiles.Find("WHERE ArticleID = @0", ArticleID);

            }
        }
        /// <summary>
        /// Link rows between one article and its categories; each row carries a CategoryID that
        /// GetVentrianCategoryByID can resolve.
        /// </summary>
        public IEnumerable<Ventrian_ArticleCategory> GetVentrianArticleCategories(int ArticleID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venArticleCategory = ctx.GetRepository<Ventrian_ArticleCategory>();
                return venArticleCategory.Find("WHERE ArticleID = @0", ArticleID);
            
            }
        }
        /// <summary>
        /// Same link-table pattern for tags; each TagID can be resolved with GetVentrianTagByID.
        /// </summary>
        public IEnumerable<Ventrian_ArticleTag> GetVentrianArticleTag(int ArticleID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venArticleTag = ctx.GetRepository<Ventrian_ArticleTag>();
                return venArticleTag.Find("WHERE ArticleID = @0", ArticleID);

            }
        }
        /// <summary>
        /// Link rows between one LiveBlog_ post and its categories, matched by PostID.
        /// </summary>
        public IEnumerable<LiveBlog_PostCategory> GetLiveBlogPostCategoryByPost(int PostID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var LBPostCats = ctx.GetRepository<LiveBlog_PostCategory>();
                return LBPostCats.Find("WHERE PostID=@0",PostID);
                
            }
        }
        /// <summary>
        /// The DNNArticle_ link tables name the post column ArticleID, so the PostID argument is
        /// matched against that column.
        /// </summary>
        public IEnumerable<DNNArticle_CategoryPost> GetDNNArticlesPostCategoryByPost(int PostID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaPostCats = ctx.GetRepository<DNNArticle_CategoryPost>();
                return dnaPostCats.Find("WHERE ArticleID=@0", PostID);

            }
        }
        /// <summary>
        /// Same ArticleID matching for the DNNArticle_ tag link rows of one post.
        /// </summary>
        public IEnumerable<DNNArticle_TagPost> GetDNNArticlesPostTagByPost(int PostID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaPostTags = ctx.GetRepository<DNNArticle_TagPost>();
                return dnaPostTags.Find("WHERE ArticleID=@0", PostID);

            }
        }
        /// <summary>
        /// SunBlog_ posts are identified by EntryID, and the same id keys their category links,
        /// tags and comments.
        /// </summary>
        public IEnumerable<SunBlog_PostCategory> GetSunBlogPostCategoryByPost(int EntryID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var SBPostCats = ctx.GetRepository<SunBlog_PostCategory>();
                return SBPostCats.Find("WHERE EntryID=@0",EntryID);

            }
        }
        /// <summary>
        /// Tags come straight from the SunBlog_Tag table filtered by EntryID, with no separate link
        /// table like the Ventrian_ and DNNArticle_ sources use.
        /// </summary>
        public IEnumerable<SunBlog_Tag> GetSunBlogPostTagsByPost(int EntryID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var SBPostTags = ctx.GetRepository<SunBlog_Tag>();
                return SBPostTags.Find("WHERE EntryID=@0",EntryID);
               
            }
        }
        /// <summary>
        /// Returns a sequence even though one tag is expected. A caller wanting the tag must take
        /// the first element and handle an empty sequence when the id matches nothing.
        /// </summary>
        public IEnumerable<Ventrian_Tag> GetVentrianTagByID(int TagID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var venTag = ctx.GetRepository<Ventrian_Tag>();
                return venTag.Find("WHERE TagID = @0", TagID);

            }
        }
        /// <summary>
        /// Same sequence-returning lookup for a Ventrian_ category by CategoryID.
        /// </summary>
        public IEnumerable<Ventrian_Category> GetVentrianCategoryByID(int CategoryID)
        {
            using ( IDataContext ctx = DataContext.Instance())
            {
                var venCat = ctx.GetRepository<Ventrian_Category>();
                return venCat.Find("WHERE CategoryID = @0", CategoryID);
            }
        }
        /// <summary>
        /// Same sequence-returning lookup for a LiveBlog_ category by CategoryID.
        /// </summary>
        public IEnumerable<LiveBlog_Category> GetLiveBlogCategoryByID(int CategoryID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var LBCategory = ctx.GetRepository<LiveBlog_Category>();
                return LBCategory.Find("WHERE CategoryID = @0", CategoryID);

            }
        }
        /// <summary>
        /// Matches ItemID, the DNNArticle_ category key. It is the same match as
        /// GetDNNArticlesCatParent, but it returns a sequence.
        /// </summary>
        public IEnumerable<DNNArticle_Category> GetDNNArticlesCategoryByID(int CategoryID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaCategory = ctx.GetRepository<DNNArticle_Category>();
                return dnaCategory.Find("WHERE ItemID = @0", CategoryID);

            }
        }
        /// <summary>
        /// Tags in the DNNArticle_ tag table are keyed by ItemID too.
        /// </summary>
        public IEnumerable<DNNArticle_Tag> GetDNNArticlesTagByID(int TagID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaCategory = ctx.GetRepository<DNNArticle_Tag>();
                return dnaCategory.Find("WHERE ItemID = @0", TagID);

            }
        }
        /// <summary>
        /// Same sequence-returning lookup for a SunBlog_ category by CategoryID.
        /// </summary>
        public IEnumerable<SunBlog_Category> GetSunBlogCategoryByID(int CategoryID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var SBCat = ctx.GetRepository<SunBlog_Category>();
                return SBCat.Find("WHERE CategoryID = @0", CategoryID);

            }
        }
        /// <summary>
        /// Comments are read per article, so importing every comment takes one call per article id.
        /// </summary>
        public IEnumerable<Ventrian_Comment> GetVentrianComments(int ArticleID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                //returns the comments from the database
                var venComments = ctx.GetRepository<Ventrian_Comment>();
                return venComments.Find("WHERE ArticleID = @0", ArticleID);
         
            }
        }
        /// <summary>
        /// SunBlog_ comments are keyed by EntryID, the same post id used for their categories and
        /// tags.
        /// </summary>
        public IEnumerable<SunBlog_Comments> GetSunBlogComments(int EntryID)
        {
            using ( IDataContext ctx = DataContext.Instance())
            {
              var SBComments = ctx.GetRepository<SunBlog_Comments>();
              return SBComments.Find("WHERE EntryID = @0",EntryID);

            }
        }
        /// <summary>
        /// DNNArticle_ comments point to their post through the DNNArticleID column, and EntryID
        /// here carries that post id.
        /// </summary>
        public IEnumerable<DNNArticle_Comment> GetDNNArticlesComments(int EntryID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                //returns the comments from the database
                var dnaComments = ctx.GetRepository<DNNArticle_Comment>();
                return dnaComments.Find("WHERE DNNArticleID = @0", EntryID);

            }
        }
        public IEnumerable<SunBlog_Comments> GetDNNArticleComments(int EntryID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var dnaComments = ctx.GetRepository<SunBlog_Comments>();
                return dnaComments.Find("WHERE EntryID = @0", EntryID);

            }
        }
    }
}
