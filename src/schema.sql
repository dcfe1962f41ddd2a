-- LabReport2: the tables its reports read, for PostgreSQL.
-- psql -d DATABASE -f src/schema.sql

CREATE TABLE D003_CustomerManagement_Main (
    CusotmerName text, CustomerFullName text);

CREATE TABLE D003_CustomerManagement_Details (
    CusotmerName text, DeliveryPlace text, ConsigneeName text, DeliveryAddress text,
    Contact text, TelFax text);

CREATE TABLE D005_ProductManager (
    ProductNo text, ProductType text, ProductName text, CustomerName text, MaterialCode text,
    StockSurplusQuantity numeric, KeepsStockRack text);

CREATE TABLE D006_ProductStock_Main (
    ProductStockNo text, StockType text, CreateDate date);

CREATE TABLE D006_ProductStock_Details (
    ProductStockNo text, MaterielNo text, Pname text, Amount numeric, Unit text,
    UnitPrice numeric, StockPlace text, Explain text);

CREATE TABLE D007_MaterialManagement (
    MaterialNo text, MaterialType text, MaterialName text, CMaterialName text, CustomerName text,
    MaterialRemainingSum numeric, Unit text, StockPlace text, Explain text);

CREATE TABLE D008_MaterialStock_Main (
    MaterialStockNo text, StockType text, CreateDate date);

CREATE TABLE D008_MaterialStock_Details (
    MaterialStockNo text, MaterialNo text, MaterialName text, Quantity numeric, Unit text,
    UnitPrice numeric, StockPlace text, Explain text);

CREATE TABLE D010_PurchaseManagement_Main (
    PurchaseNo text, FactoryName text, CreateDate date);

CREATE TABLE D010_PurchaseManagement_Details (
    PurchaseNo text, MaterialNo text, MaterialName text, Specification text, Quantity numeric,
    InventoryQuantity numeric, Unit text, UnitPrice numeric, SubTotal numeric);

CREATE TABLE D011_PurchaseControl_Main (
    PurchaseControlNo text, PurchaseControlDate date, CreateDate date, FactoryName text,
    PurchaseType text, PayingUpMonth text, SumTtotal numeric, TaxAmount numeric,
    SumPayable numeric, ReversesRemainingSum numeric, InvoiceAmount numeric);

CREATE TABLE D011_PurchaseControl_Details (
    PurchaseControlNo text, ItemNo integer, MaterialNo text, MaterialName text, Quantity numeric,
    Unit text, UnitPrice numeric, SubTotal numeric, Explain text);

CREATE TABLE D013_ProducesGoodsManagement_Main (
    DeliveryNo text, CusotmerName text, PCreateDate date, DeliveryPlace text);

CREATE TABLE D013_ProducesGoodsManagement_Details (
    DeliveryNo text, ItemNo integer, ProductName text, ApplyQuantity numeric, Unit text,
    UnitPrice numeric, SubTotal numeric);
