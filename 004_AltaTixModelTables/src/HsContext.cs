/*
 * Maps the device, dashboard, calibration, settings, property template and log tables into one
 * Entity Framework Core context. AddUpdateAsync inserts or updates an entity in one call and
 * saves, using IsAttached to skip re-attaching an entity the context already tracks. A design-time
 * factory builds the context over a local SQLite file for tooling such as migrations.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using AltaTix.Interfaces.Interface;
using Microsoft.EntityFrameworkCore.Design;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Metadata.Builders;
using Microsoft.EntityFrameworkCore.ChangeTracking;
namespace AltaTix.Model.Tables
{
    public class HsContext : DbContext
    {
        public HsContext(DbContextOptions<HsContext> options) : base(options)
        {

        }

        public DbSet<Device> Devices { get; set; }
        public DbSet<Dashboard> Dashboards { get; set; }
        public DbSet<Calibration> Calibrations { get; set; }
        public DbSet<Settings> Settings { get; set; }
        public DbSet<PropertyTemplate> PropertyTemplates { get; set; }

        public DbSet<LoggFile> LoggFiles { get; set; }
        public DbSet<LoggValue> LoggValues { get; set; }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // LoggValue has no ID, so its key is the pair of file and time stamp; two values of
            // one file with the same time stamp collide.
            modelBuilder.Entity<LoggValue>().HasKey(nameof(LoggValue.FileId), nameof(LoggValue.TimeStamp));
            base.OnModelCreating(modelBuilder);
           
        }
                                                                                                            
        public async Task<int> AddUpdateAsync<T>(T entity) where T : class, IDbIdentity  // generic version
        {
            // ID 0 marks a new row to insert; any other ID is treated as an existing row.
            if (entity.ID == 0)
            {
                Add(entity);
            }
            else
            {
                // A tracked instance already records its own changes, so it is left alone; an
                // untracked one is attached and marked Modified so every column is written on
                // save.
                if (!IsAttached(entity))
                {
                    Attach(entity);
                    Entry(entity).State = EntityState.Modified;
                }
            }
            return await this.SaveChangesAsync();
        }

        public bool IsAttached<T>(T entity) where T : class
        {
            // Compares by reference against tracked entities only, without a database query; a
            // separate object with the same ID counts as not attached.
            return Set<T>().Local.Any(e => e == entity);
        }
    }

    public class HsContextFactory : IDesignTimeDbContextFactory<HsContext>
    {
        public HsContext CreateDbContext(string[] args)
        {
            var optionsBuilder = new DbContextOptionsBuilder<HsContext>();
            optionsBuilder.UseSqlite("Data Source=AltaTixDb.sqlite");
            return new HsContext(optionsBuilder.Options);
        }
    }
}
