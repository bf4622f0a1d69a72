using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Dal
{
    /// <summary>
    /// This class will provide all the methods which are required
    /// to do D-Alias Configuration related activities. 
    /// </summary>
    internal class ReplacementCharacterDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        #region Constants

        /// <summary>
        /// Database Table Name for D-Alias.
        /// </summary>
        private const string Table_AliasConfigurations = "UrlAliasCharacterMapping";

        /// <summary>
        /// Procedure Name To Save Replacement Character.
        /// </summary>
        private const string Proc_SaveReplacementCharacter = "cms_UrlAliasAddReplace";

        /// <summary>
        /// Procedure Name To Save Map of Replacement Characters.
        /// </summary>
        private const string Proc_SaveReplacementCharacterMap = "cms_UrlAliasSetReplace";

        /// <summary>
        /// Procedure Name To Delete Replacement Character
        /// </summary>
        private const string Proc_DeleteReplacementCharacter = "cms_UrlAliasRemoveReplById";

        /// <summary>
        /// Procedure Name To Delete All Characters Belonged to A Config.
        /// </summary>
        private const string Proc_DeleteCharactersForConfig = "cms_UrlAliasRemoveReplByCfg";

        /// <summary>
        /// Procedure Name To Get Replacement Character
        /// </summary>
        private const string Proc_GetReplacementCharacter = "cms_UrlAliasGetReplaceById";

        /// <summary>
        /// Procedure Name To Get Replacement Character
        /// </summary>
        private const string Proc_GetReplacementCharacters = "cms_UrlAliasGetReplaceByCfg";

        #endregion

        #region Constructor

        /// <summary>
        /// Creates an instant having context information.
        /// </summary>
        /// <param name="requestInformation">Object containing context information.</param>
        public ReplacementCharacterDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Methods

        #region Public

        #region Methods - Save

        /// <summary>
        /// Saves a Character Replacement.
        /// </summary>
        /// <param name="character">Replacement Character To Save.</param>
        /// <returns>Returns A Replacement Character From Database With ID.</returns>    
        public ReplacementCharacter Save(ReplacementCharacter character)
        {
            SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString);
            SqlCommand cm = cn.CreateCommand();

            // Command
            cm.CommandText = Proc_SaveReplacementCharacter;
            cm.CommandType = CommandType.StoredProcedure;
            cm.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

            if (character.Id != 0)
            {
                cm.Parameters.Add(SqlDbParameter.SqlOutParameter("p_CharacterId",
                                                                   character.Id, DbType.Int64, 8));
            }
            else
            {
                cm.Parameters.Add(SqlDbParameter.SqlOutParameter("p_CharacterId",
                                                                   DBNull.Value, DbType.Int64, 8));
            }

            cm.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasConfigId",
                                                               character.ConfigId, DbType.Int32, 4));
            cm.Parameters.Add(SqlDbParameter.SqlInParameter("P_OriginalChar",
                                                               character.MatchCharacter, DbType.String, 2));
            cm.Parameters.Add(SqlDbParameter.SqlInParameter("P_ReplaceChar",
                                                               character.ReplaceCharacter, DbType.String, 20));

            // Execute
            try
            {
                cn.Open();
                cm.ExecuteNonQuery();
                character.Id = (long)cm.Parameters["p_CharacterId"].Value;
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                cm.Dispose();
                cn.Dispose();
            }
            return character;
        }

        /// <summary>
        /// Saves A Map of Character Replacements.
        /// </summary>
        /// <param name="charactermap">Actual Map of Characters To Be Replaced In URL.</param>
        /// <returns>Returns Writen Map</returns>
        public List<ReplacementCharacter> Save(List<ReplacementCharacter> charactermap)
        {
            SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString);
            SqlCommand cm = cn.CreateCommand();

            charactermap.RemoveAll(x => x == null);

            // Command
            cm.CommandText = Proc_SaveReplacementCharacterMap;
            cm.CommandType = CommandType.StoredProcedure;
            cm.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

            cm.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasConfigId",
                                                               charactermap[0].ConfigId, DbType.Int64, 8));
            cm.Parameters.Add(SqlDbParameter.SqlInParameter("p_UserDefaultChars",
                                                               getCharacterList(charactermap), DbType.String, 4000));
            cm.Parameters.Add(SqlDbParameter.SqlInParameter("p_UserReplaceChars",
                                                               getReplacementList(charactermap), DbType.String, 4000));
            // Execute
            try
            {
                cn.Open();
                cm.ExecuteNonQuery();
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                cm.Dispose();
                cn.Dispose();
            }

            return charactermap;
        }

        #endregion

        #region Methods - Delete

        /// <summary>
        /// Deletes a character map.
        /// </summary>
        /// <param name="Id">ID of a character To Delete.</param>
        public void Delete(long Id)
        {
            SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString);
            SqlCommand cm = cn.CreateCommand();

            // Command
            cm.CommandText = Proc_DeleteReplacementCharacter;
            cm.CommandType = CommandType.StoredProcedure;
            cm.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasCharReplaceId",
                                                               Id, DbType.Int64, 8));
            // Execute
            try
            {
                cn.Open();
                cm.ExecuteNonQuery();
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                cm.Dispose();
                cn.Dispose();
            }
        }

        /// <summary>
        /// Deletes all Characters in DB.
        /// </summary>
        /// <param name="ConfigId">ID of a configuration to which Delete all characters.</param>
        public void DeleteCharacters(long ConfigId)
        {
            SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString);
            SqlCommand cm = cn.CreateCommand();

            // Command
            cm.CommandText = Proc_DeleteCharactersForConfig;
            cm.CommandType = CommandType.StoredProcedure;
            cm.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasConfigId",
                                                               ConfigId, DbType.Int64, 8));

            // Execute
            try
            {
                cn.Open();
                cm.ExecuteNonQuery();
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                cm.Dispose();
                cn.Dispose();
            }
        }

        #endregion

        #region Methods - Get

        /// <summary>
        /// Get single character replacement pair.
        /// </summary>
        /// <param name="Id">Id of the character replacement.</param>
        /// <returns>Character replacement pair.</returns>
        public ReplacementCharacter GetItem(long Id)
        {
            ReplacementCharacter character = new ReplacementCharacter();

            SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString);
            SqlCommand cm = cn.CreateCommand();

            // Command
            cm.CommandText = Proc_GetReplacementCharacter;
            cm.CommandType = CommandType.StoredProcedure;
            cm.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

            cm.Parameters.Add(SqlDbParameter.SqlInParameter("p_UrlAliasCharacterId",
                                                               Id, DbType.Int64, 8));
            // Execute
            try
            {
                cn.Open();
                using (SqlDataReader reader =
                    cm.ExecuteReader(CommandBehavior.CloseConnection))
                {
                    while (reader.Read())
                    {
                        character = GetReplacementCharacterFromReader(reader);
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                cm.Dispose();
                cn.Dispose();
            }

            return character;
        }

        /// <summary>
        /// Fetches All Character Replacement Items For UrlAlias configuration.
        /// </summary>
        /// <param name="configId">ConfigId in Character Replacements Table Which To Fetch Results From.</param>
        /// <returns>Returns list of character replacement pairs.</returns>
        public List<ReplacementCharacter> GetList(long configId)
        {
            List<ReplacementCharacter> characters = new List<ReplacementCharacter>();

            SqlConnection cn = new SqlConnection(RequestInformation.ConnectionString);
            SqlCommand cm = cn.CreateCommand();

            // Command
            cm.CommandText = Proc_GetReplacementCharacters;
            cm.CommandType = CommandType.StoredProcedure;
            cm.CommandTimeout = UrlAliasingConstants.SqlCommandTimeout;

            cm.Parameters.Add(SqlDbParameter.SqlInParameter("P_UrlAliasConfigId",
                                                               configId, DbType.Int64, 8));
            // Execute
            try
            {
                cn.Open();
                using (SqlDataReader reader =
                    cm.ExecuteReader(CommandBehavior.CloseConnection))
                {
                    while (reader.Read())
                    {
                        characters.Add(GetReplacementCharacterFromReader(reader));
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                cm.Dispose();
                cn.Dispose();
            }

            return characters;
        }

        #endregion

        #endregion

        #endregion

        #region Helpers

        /// <summary>
        /// Populates a Replacement Character pair from a reader.
        /// </summary>
        /// <param name="reader">Reader to populate from</param>
        /// <returns>Populated Character Replacement Pair</returns>
        private ReplacementCharacter GetReplacementCharacterFromReader(SqlDataReader reader)
        {
            ReplacementCharacter replacementCharacter = new ReplacementCharacter();

            try
            {
                replacementCharacter.Id = EkFunctions.ReadDbLong(reader["UrlAliasCharReplaceId"]);
                replacementCharacter.ConfigId = EkFunctions.ReadDbLong(reader["UrlAliasConfigId"]);
                replacementCharacter.MatchCharacter = EkFunctions.ReadDbString(reader["OriginalChar"], false);
                replacementCharacter.ReplaceCharacter = EkFunctions.ReadDbString(reader["ReplaceChar"]);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
            }

            return replacementCharacter;
        }

        /// <summary>
        /// Gets original characters From Map of Characters.
        /// </summary>
        /// <param name="characterMappings">Mappings.</param>
        /// <returns>Original Characters.</returns>
        private string getCharacterList(List<ReplacementCharacter> characterMappings)
        {
            var characterList = characterMappings.Select(x => x.MatchCharacter).ToArray();
            return string.Join(Utilities.stringSeparator[0], characterList);
        }

        /// <summary>
        /// Gets Replacement Characters From Map of Characters.
        /// </summary>
        /// <param name="characterMappings">Mappings.</param>
        /// <returns>Replacement Characters.</returns>
        private string getReplacementList(List<ReplacementCharacter> characterMappings)
        {
            var replacementList = characterMappings.Select(x => x.ReplaceCharacter).ToArray();
            return string.Join(Utilities.stringSeparator[0], replacementList);
        }

        #endregion
    }
}
