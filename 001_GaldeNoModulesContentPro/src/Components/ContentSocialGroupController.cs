/*
 * Stores and reads the links between a content item and a role, one SocialGroup row per pair,
 * through the DNN data layer's generic repository. Each method opens its own data context in a
 * using block, makes one repository call and disposes the context. The delete-by-id overload
 * chains a lookup and a delete, so those two steps run in separate contexts.
 */
using DotNetNuke.Data;
using DotNetNuke.Data.PetaPoco;
using DotNetNuke.Entities.Roles;
using System;
using System.Collections.Generic;

namespace galdeno.Modules.ContentPro.Components
{
    public class ContentSocialGroupController
    {
        #region ContentSocialGroup Methods
        /// <summary>
        /// The key is auto-increment, so Insert lets the database assign ContentSocialGroupID.
        /// </summary>
        public void CreateSocialGroup(SocialGroup t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var share = ctx.GetRepository<SocialGroup>();
                share.Insert(t);
            }
        }

        public void DeleteSocialGroup(int SocialGroupID)
        {
            // The repository's Delete takes an entity, not a key, so the whole row is loaded first
            // by its ContentSocialGroupID primary key.
            SocialGroup t = GetSocialGroupdel(SocialGroupID);
            DeleteSocialGroup(t);
        }

        public void DeleteSocialGroup(SocialGroup t)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var shareContent = ctx.GetRepository<SocialGroup>();
                shareContent.Delete(t);
            }
        }

        /// <summary>
        /// Returns every role link of one content item, so a content item linked to three roles
        /// yields three rows.
        /// </summary>
        public IEnumerable<SocialGroup> GetSocialGroupbyContent(Int32 ContentID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var ContentGroup = ctx.GetRepository<SocialGroup>();
                return ContentGroup.Find("WHERE ContentID = @0", ContentID);
            }
        }

        public IEnumerable<SocialGroup> GetSocialGroupDel(Int32 SocialGroupID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var shareContent = ctx.GetRepository<SocialGroup>();
                return shareContent.Find("WHERE SocialGroupID = @0", SocialGroupID);
            }
        }

        /// <summary>
        /// Reverse of the lookup by content: all content items linked to one role.
        /// </summary>
        public IEnumerable<SocialGroup> GetSocialGroupByRole(Int32 RoleID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var share = ctx.GetRepository<SocialGroup>();
                return share.Find("WHERE RoleID = @0", RoleID);
            }
        }

        /// <summary>
        /// Reads every link row across all content items and roles, with no filter.
        /// </summary>
        public IEnumerable<SocialGroup> GetSocialGroup()
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var share = ctx.GetRepository<SocialGroup>();
                return share.Get();
            }
        }

        /// <summary>
        /// Single-row fetch by primary key, which DeleteSocialGroup(int) relies on before deleting.
        /// </summary>
        public SocialGroup GetSocialGroupdel(int SocialGroupID)
        {
            using (IDataContext ctx = DataContext.Instance())
            {
                var share = ctx.GetRepository<SocialGroup>();
                return share.GetById(SocialGroupID);
            }
        }


        #endregion
    }
}
