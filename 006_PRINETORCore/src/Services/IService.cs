using System;
using System.Collections.Generic;

using PRINETOR.Core.Entities;

namespace PRINETOR.Core.Services
{
    /// <summary>
    /// Interface class for service
    /// </summary>
    /// <typeparam name="TEntity">TEntity class</typeparam>
    public interface IService<TEntity> where TEntity : EntityBase, new()
    {
        /// <summary>
        /// FindByKeys method
        /// </summary>
        /// <param name="key">Key value</param>
        /// <param name="locked">Locked flag</param>
        /// <returns>Returns TEntity class</returns>
        TEntity FindByKeys(TEntity key, bool locked = false);
        
        /// <summary>
        /// FindByCriterias method
        /// </summary>
        /// <param name="obj">TEntity class</param>
        /// <param name="locked">Locked flag</param>
        /// <param name="columns">Column parameters</param>
        /// <returns>Returns TEntity class</returns>
        IEnumerable<TEntity> FindByCriterias(TEntity obj, bool locked = false, params string[] columns);
        
        /// <summary>
        /// FindAll method
        /// </summary>
        /// <param name="locked">Locked flag</param>
        /// <returns>Returns all records</returns>
        IEnumerable<TEntity> FindAll(bool locked = false);
        
        /// <summary>
        /// Inserts new record
        /// </summary>
        /// <param name="entity">TEntity Class</param>
        /// <param name="rulesets">Rule sets string array</param>
        /// <returns>Returns integer value</returns>
        int Insert(TEntity entity, params string[] rulesets);
        
        /// <summary>
        /// Inserts new record
        /// </summary>
        /// <typeparam name="TIdentity">Type of identity property</typeparam>
        /// <param name="entity">TEntity Class</param>
        /// <param name="rulesets">Rule sets string array</param>
        /// <returns>Returns item of identity type</returns>
        TIdentity Insert<TIdentity>(TEntity entity, params string[] rulesets);
        
        /// <summary>
        /// Updates the record
        /// </summary>
        /// <param name="entity">TEntity class</param>
        /// <param name="rulesets">Rule sets string array</param>
        /// <returns>Returns integer value</returns>
        int Update(TEntity entity, params string[] rulesets);
        
        /// <summary>
        /// Delete the record
        /// </summary>
        /// <param name="entity">TEntity class</param>
        /// <param name="rulesets">Rule sets string array</param>
        /// <returns>Returns integer value</returns>
        int Delete(TEntity entity, params string[] rulesets);
        
        /// <summary>
        /// Delete the record by criteria
        /// </summary>
        /// <param name="entity">TEntity class</param>
        /// <param name="columnNames">Column names of string array</param>
        /// <param name="rulesets">Rule sets string array</param>
        /// <returns>Returns integer value</returns>
        int DeleteByCriteria(TEntity entity, string[] columnNames, params string[] rulesets);
    }
}
