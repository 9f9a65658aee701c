-- The main load of the data warehouse: the Load job runs it.
CREATE OR ALTER PROCEDURE dwh.Load
AS
BEGIN
    SET NOCOUNT ON;

    EXECUTE dbo.Initialization;

    -- Add the loads of the tables here, for example:
    -- LOAD INTO dwh.DimCustomers KEY (CustomerCode) SELECT CustomerCode, CustomerName FROM staging.Customers;
END
