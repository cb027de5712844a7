-- EasyView's database: one row a batch of tickets.
CREATE TABLE IF NOT EXISTS TASK_BATCH (
    BATCH_INFO  varchar(100) PRIMARY KEY,   -- date/district/branch/teller/currency
    REVIEWER    varchar(20),                -- 复核员
    IMAGE_PATH  varchar(260)                -- the folder of the batch's images and index.xml
);
